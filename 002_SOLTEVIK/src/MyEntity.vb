''' <summary>
''' A flat record of contact data held entirely as strings, one public field per property. Several
''' field names match the CRM attribute names hard-coded in Entity's Contact mapping, such as
''' contactid and address1_line1. The constructor sets nothing, so every field starts as Nothing
''' until a caller assigns it.
''' </summary>
Public Class MyEntity
    Public contactid As String ' Key
    Public firstname As String
    Public lastname As String
    Public jobtitle As String
    Public address1_line1 As String
    Public address1_line2 As String
    Public address1_line3 As String
    Public address1_city As String
    Public address1_postalcode As String
    Public address1_stateorprovince As String
    Public address1_country As String
    Public telephone1 As String ' Not "phone1"
    Public telephone2 As String
    Public fax As String
    Public mobilephone As String
    Public emailaddress1 As String ' Not "email"
    Public websiteurl As String
    Public skype As String
    Public parentcustomer As String
    Public notes As String
    Public datemodif As String
    Public datecreation As String
    Public frontIMG As String
    Public backIMG As String
    Public picIMG As String
    Public Sub New()

    End Sub
End Class

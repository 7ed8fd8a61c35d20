' Turns a pipe-delimited string of localized dialog texts into a stringsFromCI object, and writes
' base64-decoded bytes to a file. splitLngStr splits the input on '|'. If the first piece equals
' forceDlgFlag, it reports that through its ByRef argument and skips the piece. It hands each
' remaining piece to setValue by position, so pieces must arrive in the declaration order of
' localizedStr.
Imports System.IO

Public Class stringsFromCI
    Public dlgTitle As String
    Public labelConnType As String
    Public comboConnTypeOnline365 As String
    Public comboConnTypeOnline As String
    Public comboConnTypeOnPremises As String
    Public comboConnTypeOnPremisesWin As String
    Public comboConnTypeOnPremisesIFD As String
    Public labelUrl As String
    Public labelUser As String
    Public labelPsw As String
    Public labelDom As String
    Public labelDeviceId As String
    Public labelDevicePsw As String
    Public butonOK As String
    Public butonCancel As String

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, and splitLngStr uses that number as the
    ''' position of a piece in its input.
    ''' </summary>
    Enum localizedStr
        dlgTitle
        labelConnType
        comboConnTypeOnline365
        comboConnTypeOnline
        comboConnTypeOnPremises
        comboConnTypeOnPremisesWin
        comboConnTypeOnPremisesIFD
        labelUrl
        labelUser
        labelPsw
        labelDom
        labelDeviceId
        labelDevicePsw
        butonOK
        butonCancel
    End Enum

    ''' <summary>
    ''' A number outside the enum's range matches no Case and changes nothing, so pieces past
    ''' butonCancel are dropped.
    ''' </summary>
    Sub setValue(ByVal strId As localizedStr, ByVal str As String)
        Select Case strId
            Case localizedStr.dlgTitle
                dlgTitle = str
                Exit Select
            Case localizedStr.labelConnType
                labelConnType = str
                Exit Select
            Case localizedStr.comboConnTypeOnline365
                comboConnTypeOnline365 = str
                Exit Select
            Case localizedStr.comboConnTypeOnline
                comboConnTypeOnline = str
                Exit Select
            Case localizedStr.comboConnTypeOnPremises
                comboConnTypeOnPremises = str
                Exit Select
            Case localizedStr.comboConnTypeOnPremisesWin
                comboConnTypeOnPremisesWin = str
                Exit Select
            Case localizedStr.comboConnTypeOnPremisesIFD
                comboConnTypeOnPremisesIFD = str
                Exit Select
            Case localizedStr.labelUrl
                labelUrl = str
                Exit Select
            Case localizedStr.labelUser
                labelUser = str
                Exit Select
            Case localizedStr.labelPsw
                labelPsw = str
                Exit Select
            Case localizedStr.labelDom
                labelDom = str
                Exit Select
            Case localizedStr.labelDeviceId
                labelDeviceId = str
                Exit Select
            Case localizedStr.labelDevicePsw
                labelDevicePsw = str
                Exit Select
            Case localizedStr.butonOK
                butonOK = str
                Exit Select
            Case localizedStr.butonCancel
                butonCancel = str
                Exit Select
        End Select
    End Sub
End Class

Public Class Helpers
    Public Shared forceDlgFlag As String = "FORCEDLGFLAG"

    ''' <summary>
    ''' Decoding happens before File.Create, so invalid base64 throws before any file is created or
    ''' overwritten. Any failure surfaces as an exception rather than a False result.
    ''' </summary>
    Public Shared Function write_file_from_base64(ByVal b64str As String, ByVal file_path As String) As Boolean
        Dim bytes As Byte() = Convert.FromBase64String(b64str)
        Dim newFile As FileStream = File.Create(file_path)

        Dim binary = New BinaryWriter(newFile)
        binary.Write(bytes)
        binary.Close()
        newFile.Close()
        Return True
    End Function

    Public Shared Function splitLngStr(ByVal str As String, ByRef forceDlg As Boolean) As stringsFromCI
        ' Reset first so the caller never keeps a stale True from an earlier call.
        forceDlg = False
        ' Split always returns at least one element, so parts(0) exists even for an empty string.
        Dim parts = str.Split("|"c)
        Dim i = 0
        ' For "FORCEDLGFLAG|Title|Type", forceDlg becomes True and i starts at 1, giving dlgTitle
        ' "Title" and labelConnType "Type". For "Title|Type" the same fields are set and forceDlg
        ' stays False.
        If forceDlgFlag = parts(0) Then
            forceDlg = True
            i = 1
        End If

        Dim retStr = New stringsFromCI()
        Dim j = 0
        For k As Integer = i To parts.Length - 1
            ' j counts from 0 regardless of i, so the first text always lands in dlgTitle. Fields
            ' with no matching piece stay Nothing.
            retStr.setValue(j, parts(k))
            j = j + 1
        Next

        Return retStr
    End Function
End Class

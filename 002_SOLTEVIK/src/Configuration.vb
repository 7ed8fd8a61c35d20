Imports System.Collections.Generic

''' <summary>
''' Holds one Entity per supported entity name, all read from the same .INI file.
''' </summary>
Public Class Configuration
    Private _Path_INI_file As String

    ''' <summary>
    ''' List of entities
    ''' </summary>
    Private _entities As Dictionary(Of EntityName, Entity) = New Dictionary(Of EntityName, Entity)

    ''' <summary>
    ''' The current selected CRM entity
    ''' </summary>
    Public SelectedEntity As String

#Region "Doc"

    ''' <summary>
    ''' Check if the .INI file is complete. 
    ''' </summary>
    ''' <returns><c>true</c> if complete, <c>false</c> otherwise.</returns>
    Private Function _IsComplete(ByVal Path_INI_file As String) As Boolean
        Dim sectionsList = New String() {
                "EntityMapping",
                "FieldMapping-account",
                "FieldMapping-contact",
                "FieldMapping-lead",
                "MetaData-FieldLength-account",
                "MetaData-FieldLength-contact",
                "MetaData-FieldLength-lead"
            }
        Dim ini = New ComINI
        ' All seven sections must exist; the first missing one returns False.
        For Each section As String In sectionsList
            If Not ini.ExisteSection(Path_INI_file, section) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Throws KeyNotFoundException before Init and for Annotation, which Init never adds.
    ''' </summary>
    Public Function Entities(ByVal key As EntityName) As Entity
        Return _entities(key)
    End Function

#Region "Doc"

    ''' <summary>
    ''' Constructor
    ''' </summary>
#End Region

    Public Sub New()

    End Sub

#Region "Doc"

    ''' <summary>
    ''' Init configuration with automap
    ''' </summary>
    ''' <param name="Path_INI_file">Path to .INI file</param>
#End Region

    ''' <summary>
    ''' Call once per instance. A second call adds the same keys again, and Dictionary.Add
    ''' throws ArgumentException.
    ''' </summary>
    Public Sub Init(ByVal Path_INI_file As String)
        Dim ini As New ComINI()
        _Path_INI_file = Path_INI_file

        _entities.Add(EntityName.Account, New Entity(EntityName.Account, Path_INI_file))
        _entities.Add(EntityName.Contact, New Entity(EntityName.Contact, Path_INI_file))
        _entities.Add(EntityName.Lead, New Entity(EntityName.Lead, Path_INI_file))

        'Last selected entity
        Dim selected As String = ini.GetCle(_Path_INI_file, "EntityMapping", "CRMEntity")
        ' Kept as the raw .INI string; it is not checked against EntityName.
        SelectedEntity = selected
    End Sub

End Class

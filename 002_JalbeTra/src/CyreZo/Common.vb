' Keeps a shared registry of open configuration files keyed by alias, held in two arrays where the
' file at each index belongs to the alias at the same index. TTConfigFileByAlias adds itself after
' reading and removes itself when it closes, so GetIniByAlias can reach a loaded file by name.
#Region "Imports Libraries"

Imports JalbeTra.CyreZo


#End Region

#Region "Common"
Namespace CyreZo
<System.CLSCompliant(True)> _
Public Class Common


    Private Shared IniFiles() As TTConfigFileByAlias = {}

    Public Shared AliasForIniFiles() As String = {}


    ''' <summary>
    ''' With three files registered this returns 2, and with none it returns -1.
    ''' </summary>
    Public Shared ReadOnly Property Count() As Integer
        Get
            Return IniFiles.Length() - 1
        End Get

    End Property
    ''' <summary>
    ''' Both arrays grow by one so the new file and its alias share the last index; duplicate
    ''' aliases are kept.
    ''' </summary>
    Public Shared Sub Add(ByVal configFileByAlias As TTConfigFileByAlias, ByVal fAlias As String)

        ReDim Preserve IniFiles(IniFiles.Length())
        IniFiles(IniFiles.Length() - 1) = configFileByAlias

        ReDim Preserve AliasForIniFiles(AliasForIniFiles.Length())
        AliasForIniFiles(AliasForIniFiles.Length() - 1) = fAlias

    End Sub
    ''' <summary>
    ''' Returns the file of the first matching alias, or Nothing when none matches or the search
    ''' throws.
    ''' </summary>
    Public Shared Function GetIniByAlias(ByVal fileAlias As String) As TTConfigFileByAlias

        Dim i As Integer
        Try

            For i = 0 To AliasForIniFiles.Length() - 1

                If AliasForIniFiles(i) = fileAlias Then

                    Return IniFiles(i)

                End If

            Next
        Catch ex As Exception

            Return Nothing
        End Try

        Return Nothing

    End Function
    Public Shared Function GetIniByAlias(ByVal fileAliasEnum As [Enum]) As TTConfigFileByAlias
        Return GetIniByAlias(fileAliasEnum.ToString())
    End Function
    Public Shared Sub RemoveIniByAlias(ByVal fileAlias As String)

        Dim i As Integer
        Dim j As Integer
        Dim indexToRemove As Integer = -1

        For i = 0 To AliasForIniFiles.Length() - 1

            If AliasForIniFiles(i) = fileAlias Then

                indexToRemove = i
                Exit For

            End If


        Next
        ' Later elements shift down one slot and the array then shrinks by one, so removing index
        ' 1 of A, B, C leaves A, C.
        If indexToRemove <> -1 Then
            For j = 0 To AliasForIniFiles.Length() - 1
                If j < indexToRemove Then
                    AliasForIniFiles(j) = AliasForIniFiles(j)
                ElseIf j > indexToRemove Then
                    AliasForIniFiles(j - 1) = AliasForIniFiles(j)
                End If
            Next

            ReDim Preserve AliasForIniFiles(AliasForIniFiles.Length() - 2)
            ' The alias is already gone from its array here, so the call back into
            ' RemoveIniByAlias from CloseFile or WriteToFileAndClose no longer finds it; files
            ' with errors or warnings are closed without writing.
            If IniFiles(indexToRemove) IsNot Nothing Then
                If IniFiles(indexToRemove).ContainsErrorsOrWarnings Then
                    IniFiles(indexToRemove).CloseFile()
                Else
                    IniFiles(indexToRemove).WriteToFileAndClose()
                End If
            End If
            For j = 0 To IniFiles.Length() - 1
                If j < indexToRemove Then
                    IniFiles(j) = IniFiles(j)
                ElseIf j > indexToRemove Then
                    IniFiles(j - 1) = IniFiles(j)
                End If
            Next

            ReDim Preserve IniFiles(IniFiles.Length() - 2)

        End If
    End Sub
    Public Shared Sub RemoveIniByAlias(ByVal fileAliasEnum As [Enum])
        RemoveIniByAlias(fileAliasEnum.ToString())
    End Sub


End Class
End Namespace
#End Region

Imports System.Collections.Specialized

Namespace CyreZo

    ''' <summary>
    ''' The test-procedure file behind TTDeviceConfig.FullPathName_TestCfgFile, an INI file read
    ''' through TTConfigurationFile:
    '''   [Tests]
    '''   &lt;acronym of the procedure&gt;=&lt;name of the procedure&gt;;&lt;acronym of its default language&gt;
    '''   [Languages]
    '''   &lt;acronym of the language&gt;=&lt;name of the language&gt;
    ''' For example "ITA=ITALY;ITA" under [Tests] and "ENG=ENGLISH" under [Languages].
    ''' </summary>
    <CLSCompliant(True)> _
    Public Class TTSpecialConfigurationFile
        Inherits TTConfigurationFile

        Private Const TESTS As String = "Tests"
        Private Const LANGUAGES As String = "Languages"

        Public Structure strDataTest
            Dim AcronymTest As String
            Dim NameTest As String
            Dim AcronymDefaultLanguage As String
        End Structure

        Public Sub New(ByVal FileName As String)
            MyBase.New(FileName)
        End Sub

        ''' <summary>The procedures in file order.</summary>
        Public Function GetAllDataTests() As strDataTest()
            Dim Acronyms As StringCollection = GetEntries(TESTS)
            Dim DataTests(Acronyms.Count - 1) As strDataTest
            For i As Integer = 0 To Acronyms.Count - 1
                Dim Fields() As String = Me(TESTS, Acronyms(i)).Split(";"c)
                DataTests(i).AcronymTest = Acronyms(i)
                DataTests(i).NameTest = Fields(0)
                DataTests(i).AcronymDefaultLanguage = If(Fields.Length > 1, Fields(1), String.Empty)
            Next
            Return DataTests
        End Function

        ''' <summary>The name of a language acronym, or the acronym itself when it is not listed.</summary>
        Public Function GetNameLanguageFromAcronym(ByVal Acronym As String) As String
            If GetEntries(LANGUAGES).Contains(Acronym) Then Return Me(LANGUAGES, Acronym)
            Return Acronym
        End Function

        ''' <summary>The acronym of a language name, or the name itself when it is not listed.</summary>
        Public Function GetAcronymLanguageFromName(ByVal Name As String) As String
            For Each Acronym As String In GetEntries(LANGUAGES)
                If Me(LANGUAGES, Acronym) = Name Then Return Acronym
            Next
            Return Name
        End Function

    End Class

End Namespace

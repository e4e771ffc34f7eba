Imports System
Imports Microsoft.VisualBasic
Imports System.Resources
Imports System.Globalization
Module Global_language
    Public language As ResourceManager
    ''' <summary>
    ''' Picks the Chinese resource set when the current culture name starts with zh-CN and the
    ''' English set otherwise; this must run before language is used.
    ''' </summary>
    Public Sub csh()
        Dim language_p As CultureInfo
        language_p = CultureInfo.CurrentCulture
        If language_p.Name.StartsWith("zh-CN") Then
            language = My.Resources.Resource_zh.ResourceManager
        Else
            language = My.Resources.Resource_en.ResourceManager
        End If
    End Sub
End Module

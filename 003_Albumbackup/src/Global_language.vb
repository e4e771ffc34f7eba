' Chooses the UI string resources: csh sets language to the Chinese set for zh-CN cultures and to
' English otherwise; language stays Nothing until csh runs.
Imports System.Globalization
Imports System.Resources

Public Module Global_language
    Public language As ResourceManager
    Public Sub csh()
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        If ci.Name.StartsWith("zh-CN") Then ' 如果系统是中文
            Global_language.language = My.Resources.Resource_zh.ResourceManager
        Else ' 默认英文
            Global_language.language = My.Resources.Resource_en.ResourceManager
        End If
    End Sub
End Module

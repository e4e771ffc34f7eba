Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class Resource_zh

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Albumbackup.Resource_zh", GetType(Resource_zh).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AboutBox1_str1() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str2() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str3() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str4() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str5() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str6() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str7() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str8() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AboutBox1_str9() As String
            Get
                Return ResourceManager.GetString("AboutBox1_str9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property chat_str1() As String
            Get
                Return ResourceManager.GetString("chat_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property chat_str2() As String
            Get
                Return ResourceManager.GetString("chat_str2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property chat_str3() As String
            Get
                Return ResourceManager.GetString("chat_str3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str16() As String
            Get
                Return ResourceManager.GetString("clsdb_str16", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str17() As String
            Get
                Return ResourceManager.GetString("clsdb_str17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str18() As String
            Get
                Return ResourceManager.GetString("clsdb_str18", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str19() As String
            Get
                Return ResourceManager.GetString("clsdb_str19", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str2() As String
            Get
                Return ResourceManager.GetString("clsdb_str2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str20() As String
            Get
                Return ResourceManager.GetString("clsdb_str20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str21() As String
            Get
                Return ResourceManager.GetString("clsdb_str21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str22() As String
            Get
                Return ResourceManager.GetString("clsdb_str22", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str23() As String
            Get
                Return ResourceManager.GetString("clsdb_str23", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str4() As String
            Get
                Return ResourceManager.GetString("clsdb_str4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str5() As String
            Get
                Return ResourceManager.GetString("clsdb_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property clsdb_str6() As String
            Get
                Return ResourceManager.GetString("clsdb_str6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dialog1_str1() As String
            Get
                Return ResourceManager.GetString("Dialog1_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dialog1_str4() As String
            Get
                Return ResourceManager.GetString("Dialog1_str4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dialog1_str5() As String
            Get
                Return ResourceManager.GetString("Dialog1_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a1() As String
            Get
                Return ResourceManager.GetString("form_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a10() As String
            Get
                Return ResourceManager.GetString("form_a10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a11() As String
            Get
                Return ResourceManager.GetString("form_a11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a12() As String
            Get
                Return ResourceManager.GetString("form_a12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a13() As String
            Get
                Return ResourceManager.GetString("form_a13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a14() As String
            Get
                Return ResourceManager.GetString("form_a14", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a15() As String
            Get
                Return ResourceManager.GetString("form_a15", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a16() As String
            Get
                Return ResourceManager.GetString("form_a16", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a17() As String
            Get
                Return ResourceManager.GetString("form_a17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a18() As String
            Get
                Return ResourceManager.GetString("form_a18", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a19() As String
            Get
                Return ResourceManager.GetString("form_a19", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a2() As String
            Get
                Return ResourceManager.GetString("form_a2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a20() As String
            Get
                Return ResourceManager.GetString("form_a20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a21() As String
            Get
                Return ResourceManager.GetString("form_a21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a22() As String
            Get
                Return ResourceManager.GetString("form_a22", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a23() As String
            Get
                Return ResourceManager.GetString("form_a23", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a24() As String
            Get
                Return ResourceManager.GetString("form_a24", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a25() As String
            Get
                Return ResourceManager.GetString("form_a25", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a26() As String
            Get
                Return ResourceManager.GetString("form_a26", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a27() As String
            Get
                Return ResourceManager.GetString("form_a27", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a28() As String
            Get
                Return ResourceManager.GetString("form_a28", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a3() As String
            Get
                Return ResourceManager.GetString("form_a3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a4() As String
            Get
                Return ResourceManager.GetString("form_a4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a5() As String
            Get
                Return ResourceManager.GetString("form_a5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a6() As String
            Get
                Return ResourceManager.GetString("form_a6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a7() As String
            Get
                Return ResourceManager.GetString("form_a7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a8() As String
            Get
                Return ResourceManager.GetString("form_a8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form_a9() As String
            Get
                Return ResourceManager.GetString("form_a9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property form1_a1() As String
            Get
                Return ResourceManager.GetString("form1_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str1() As String
            Get
                Return ResourceManager.GetString("frmdef_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str2() As String
            Get
                Return ResourceManager.GetString("frmdef_str2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str3() As String
            Get
                Return ResourceManager.GetString("frmdef_str3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str5() As String
            Get
                Return ResourceManager.GetString("frmdef_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str6() As String
            Get
                Return ResourceManager.GetString("frmdef_str6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str7() As String
            Get
                Return ResourceManager.GetString("frmdef_str7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmdef_str8() As String
            Get
                Return ResourceManager.GetString("frmdef_str8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str1() As String
            Get
                Return ResourceManager.GetString("frmmain_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str29() As String
            Get
                Return ResourceManager.GetString("frmmain_str29", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str3() As String
            Get
                Return ResourceManager.GetString("frmmain_str3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str36() As String
            Get
                Return ResourceManager.GetString("frmmain_str36", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str37() As String
            Get
                Return ResourceManager.GetString("frmmain_str37", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str42() As String
            Get
                Return ResourceManager.GetString("frmmain_str42", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str43() As String
            Get
                Return ResourceManager.GetString("frmmain_str43", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str44() As String
            Get
                Return ResourceManager.GetString("frmmain_str44", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str46() As String
            Get
                Return ResourceManager.GetString("frmmain_str46", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str52() As String
            Get
                Return ResourceManager.GetString("frmmain_str52", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str54() As String
            Get
                Return ResourceManager.GetString("frmmain_str54", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str55() As String
            Get
                Return ResourceManager.GetString("frmmain_str55", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str66() As String
            Get
                Return ResourceManager.GetString("frmmain_str66", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str67() As String
            Get
                Return ResourceManager.GetString("frmmain_str67", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str70() As String
            Get
                Return ResourceManager.GetString("frmmain_str70", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str71() As String
            Get
                Return ResourceManager.GetString("frmmain_str71", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str72() As String
            Get
                Return ResourceManager.GetString("frmmain_str72", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str75() As String
            Get
                Return ResourceManager.GetString("frmmain_str75", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmmain_str85() As String
            Get
                Return ResourceManager.GetString("frmmain_str85", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str1() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str10() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str11() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str12() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str13() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str17() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str20() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str21() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str26() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str26", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str27() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str27", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str28() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str28", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property frmTbsz_str32() As String
            Get
                Return ResourceManager.GetString("frmTbsz_str32", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property help_str1() As String
            Get
                Return ResourceManager.GetString("help_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imglist_str5() As String
            Get
                Return ResourceManager.GetString("imglist_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property imglist_str7() As String
            Get
                Return ResourceManager.GetString("imglist_str7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str1() As String
            Get
                Return ResourceManager.GetString("listfj_str1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str12() As String
            Get
                Return ResourceManager.GetString("listfj_str12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str2() As String
            Get
                Return ResourceManager.GetString("listfj_str2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str3() As String
            Get
                Return ResourceManager.GetString("listfj_str3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str5() As String
            Get
                Return ResourceManager.GetString("listfj_str5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str6() As String
            Get
                Return ResourceManager.GetString("listfj_str6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property listfj_str7() As String
            Get
                Return ResourceManager.GetString("listfj_str7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property mc_a1() As String
            Get
                Return ResourceManager.GetString("mc_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property mc_a2() As String
            Get
                Return ResourceManager.GetString("mc_a2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property mc_a3() As String
            Get
                Return ResourceManager.GetString("mc_a3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rwm_a1() As String
            Get
                Return ResourceManager.GetString("rwm_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property rwm_a2() As String
            Get
                Return ResourceManager.GetString("rwm_a2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property task_a1() As String
            Get
                Return ResourceManager.GetString("task_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property task_a2() As String
            Get
                Return ResourceManager.GetString("task_a2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a1() As String
            Get
                Return ResourceManager.GetString("yjfk_a1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a2() As String
            Get
                Return ResourceManager.GetString("yjfk_a2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a3() As String
            Get
                Return ResourceManager.GetString("yjfk_a3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a4() As String
            Get
                Return ResourceManager.GetString("yjfk_a4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a5() As String
            Get
                Return ResourceManager.GetString("yjfk_a5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a6() As String
            Get
                Return ResourceManager.GetString("yjfk_a6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property yjfk_a7() As String
            Get
                Return ResourceManager.GetString("yjfk_a7", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

Namespace My.Resources

    '''<summary>
    '''  The updater's texts String1 … String9 in English.
    '''</summary>
    Friend Class Resource_en

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("OA_PRINTUPDATE.Resource_en", GetType(Resource_en).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
    End Class
End Namespace

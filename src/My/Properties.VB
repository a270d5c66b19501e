Namespace My
    Module Properties
        Public Class _properties

            Public Property Fallout() As String
                Get
                    Return My.Settings.Fallout
                End Get
                Set(ByVal value As String)
                    My.Settings.Fallout = value
                    My.Settings.Save()
                End Set
            End Property

            Public Property FalloutPrefs() As String
                Get
                    Return My.Settings.FalloutPrefs
                End Get
                Set(ByVal value As String)
                    My.Settings.FalloutPrefs = value
                    My.Settings.Save()
                End Set
            End Property

            Public ReadOnly Property FalloutDefault() As String
                Get
                    Return My.Settings.Fallout_Default
                End Get
            End Property

        End Class

    End Module
End Namespace

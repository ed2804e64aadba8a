Namespace My
    ''' <summary>
    ''' Read by the tests to open their own database connection.
    ''' </summary>
    Friend Class MySettings
        Public Property iConnect As String = "Data Source=localhost;User ID=sa"
    End Class

    Friend Module MySettingsProperty
        ''' <summary>
        ''' Built once, so every caller shares one instance.
        ''' </summary>
        Friend ReadOnly Property Settings As New MySettings
    End Module
End Namespace

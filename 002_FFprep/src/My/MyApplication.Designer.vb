Namespace My
    
    Partial Friend Class MyApplication
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
End Namespace

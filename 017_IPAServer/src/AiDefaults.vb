Friend Class AiDefaults
End Class

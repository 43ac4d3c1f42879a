Partial Class DialogControlResources
End Class

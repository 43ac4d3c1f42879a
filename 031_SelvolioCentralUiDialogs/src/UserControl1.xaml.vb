''' <summary>
'''     Interaktionslogik für UserControl1.xaml
''' </summary>
Partial Public Class UserControl1
End Class

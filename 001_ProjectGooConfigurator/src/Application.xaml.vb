''' <summary>
''' Class File for Application.xaml
''' </summary>
Class Application

End Class

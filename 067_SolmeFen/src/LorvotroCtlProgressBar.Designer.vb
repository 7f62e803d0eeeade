Partial Class LorvotroCtlProgressBar : Inherits ProgressBar

End Class

''' <summary>
''' Interaction logic for NumberGeneratorView.xaml for a single Number Generator Item in an Number Generators Item Control..
''' </summary>
Partial Public Class NumberGeneratorView
End Class

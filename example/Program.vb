' Does a caller's part: Example <xml file> <pdf path> <version text>
Module Program
    Sub Main(args As String())
        Dim generator As New pdfgen()
        generator.scontent = System.IO.File.ReadAllText(args(0))
        generator.filenameforPDF = args(1)
        generator.version = args(2)
        generator.createpdffile()
    End Sub
End Module

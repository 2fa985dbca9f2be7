<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test calls pdfgen as a caller does, then reads the PDF's page contents back.
Public Class PdfgenTests
    Implements IDisposable

    Private Const AdobeKey As String = "SOFTWARE\ADOBE"
    ''' <summary>
    ''' Read in the field initializer, which runs before the constructor body creates the key, so
    ''' Dispose knows whether the key existed before this test and can put the machine back as it
    ''' was.
    ''' </summary>
    Private ReadOnly hadKey As Boolean = Registry.LocalMachine.OpenSubKey(AdobeKey) IsNot Nothing
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test writes to its own fresh
    ''' temporary file.
    ''' </summary>
    Private ReadOnly pdfPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".pdf")
    Private ReadOnly sample As String = File.ReadAllText("sample.xml")

    Public Sub New()
        ' CreateSubKey opens the key if it exists and creates it if not, so every test starts with
        ' the key present, which pdfgen needs before it will write a PDF.
        Registry.LocalMachine.CreateSubKey(AdobeKey)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' If the key was there before, it is recreated, since RefusesWithoutPdfReader deletes it.
        ' Otherwise it is removed, and passing False means no error if it is already gone.
        If hadKey Then Registry.LocalMachine.CreateSubKey(AdobeKey) Else Registry.LocalMachine.DeleteSubKey(AdobeKey, False)
        File.Delete(pdfPath)
    End Sub

    ' Runs the report, closing every message box it shows; returns the boxes' texts.
    Private Function Report(xml As String) As List(Of String)
        Dim boxes As New List(Of String)
        ' The timer's Tick runs on the UI thread, and a modal box keeps pumping messages. So while
        ' createpdffile is blocked on a box, the handler still runs, records the box and closes
        ' it.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' ToList copies OpenForms first, because closing a form removes
                                   ' it from the collection while the loop walks it.
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       ' The box's text is read from its non-public msgbox_text
                                       ' field through reflection, since the box shows no public
                                       ' property for it.
                                       boxes.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Dim generator As New pdfgen()
        generator.scontent = xml
        generator.filenameforPDF = pdfPath
        ' The trailing space is kept, and FooterOnEveryPage expects this text drawn as its own
        ' string, followed by the page number as a separate string.
        generator.version = "v9 page "
        generator.createpdffile()
        timer.Dispose()
        Return boxes
    End Function

    Private Function Pages() As String()
        Dim reader As New PdfReader(pdfPath)
        ' Page numbers run from 1, so element 0 of the array holds page 1's content stream,
        ' decoded so tests can search it as text.
        Return Enumerable.Range(1, reader.NumberOfPages).Select(Function(n) Text.Encoding.Default.GetString(reader.GetPageContent(n))).ToArray()
    End Function

    ' The x offset at which a cell's text is drawn, so that a value can be matched to its header.
    Private Shared Function Column(page As String, text As String) As String
        ' For a match such as "72.5 -14 Td /F1 9 Tf (Email)Tj", this returns "72.5". Only the x
        ' operand is captured, so equal results mean the same column on different rows, and
        ' Regex.Escape makes the cell text match literally.
        Return Regex.Match(page, "([\d.]+) -[\d.]+ Td\s+/F\d+ \d+ Tf\s+\(" & Regex.Escape(text) & "\)Tj").Groups(1).Value
    End Function

    <Fact>
    Public Sub SummaryPageAndHeader()
        Report(sample)
        Dim summary As String = Pages()(0)
        Assert.Contains("(Report on Shop    created on: 2026-12-15)Tj", summary)
        Assert.Contains("(Database Name : Shop)Tj", summary)
        Assert.Contains("(Server Name : dbhost)Tj", summary)
        Assert.Contains("(Total Number of Tables : 2)Tj", summary)
        Assert.Contains("(Total Number of Views : 1)Tj", summary)
        Assert.Contains("(Total Number of Stored Procedures : 1)Tj", summary)
    End Sub

    <Fact>
    Public Sub TablesSection()
        Report(sample)
        Dim all As String() = Pages()
        ' The sample yields five pages in order: summary, Customer, Orders, the view and the
        ' procedure.
        Dim customer As String = all(1)
        Assert.Contains("(Tables)Tj", customer)
        Assert.Contains("(1 . Customer)Tj", customer)
        Assert.Contains("( , Created on :2026-01-10)Tj", customer)
        ' Email has no Primary_Key or Default_Value: blank cells keep its values under their headers.
        Assert.Equal(Column(customer, "Column Name"), Column(customer, "Email"))
        Assert.Equal(Column(customer, "Ordinal"), Column(customer, "2"))
        Assert.Equal(Column(customer, "Data Type"), Column(customer, "varchar"))
        Assert.Equal(Column(customer, "Index Type"), Column(customer, "Table Name"))
        Assert.Equal(Column(customer, "PK_Customer"), Column(customer, "Clustered"))
        Assert.Equal(Column(customer, "Sort Order"), Column(customer, "ASC"))
        Assert.Equal(Column(customer, "Grantee"), Column(customer, "sales"))
        Assert.Equal(Column(customer, "Privilege"), Column(customer, "SELECT"))
        Dim orders As String = all(2)
        Assert.Contains("(2 . Orders)Tj", orders)
        Assert.Contains("(Foreign Keys)Tj", orders)
        Assert.Equal(Column(orders, "Update Rule"), Column(orders, "CASCADE"))
        Assert.Equal(Column(orders, "Delete Rule"), Column(orders, "NO ACTION"))
    End Sub

    <Fact>
    Public Sub ViewsSection()
        Report(sample)
        Dim view As String = Pages()(3)
        Assert.Contains("(VIEWS)Tj", view)
        Assert.Contains("(1. CustomerOrders)Tj", view)
        Assert.Contains("(SELECT c.Email, o.OrderId FROM Customer c JOIN Orders o ON o.CustomerId = c.CustomerId)Tj", view)
        Assert.Equal(Column(view, "Table Name"), Column(view, "Orders"))
        Assert.Equal(Column(view, "Column Name"), Column(view, "OrderId"))
    End Sub

    <Fact>
    Public Sub StoredProceduresSection()
        Report(sample)
        Dim procedure As String = Pages()(4)
        Assert.Contains("(Stored Procedures)Tj", procedure)
        Assert.Contains("(1. GetOrders)Tj", procedure)
        Assert.Contains("(SELECT OrderId FROM Orders WHERE CustomerId = @CustomerId)Tj", procedure)
        Assert.Equal(Column(procedure, "Type"), Column(procedure, "Table"))
        Assert.Equal(Column(procedure, "Selected"), Column(procedure, "Yes"))
        Assert.Equal(Column(procedure, "Column"), Column(procedure, "OrderId"))
    End Sub

    <Fact>
    Public Sub FooterOnEveryPage()
        Report(sample)
        Dim all As String() = Pages()
        Assert.Equal(5, all.Length)
        For n As Integer = 1 To all.Length
            ' Page n must carry the version text, then a newline, then n.
            Assert.Contains("(v9 page )Tj" & vbLf & "(" & n & ")Tj", all(n - 1))
        Next
    End Sub

    ' Mono 6.8 refuses to hand a document to a viewer, so its error from Process.Start reaches the box.
    <Fact>
    Public Sub OpensTheFinishedFile()
        Dim boxes As List(Of String) = Report(sample)
        Assert.Equal(5, Pages().Length)
        ' Exactly one box appears, and it comes after all five pages were written, so the viewer
        ' is only started once the file is finished.
        Assert.Contains("Process.Start", Assert.Single(boxes))
    End Sub

    <Fact>
    Public Sub RefusesWithoutPdfReader()
        Registry.LocalMachine.DeleteSubKey(AdobeKey)
        ' The key check happens before the output file is created, so only the message box appears
        ' and no file is left behind.
        Assert.Equal("PDF is not installed in this machine, please install and try this option", Assert.Single(Report(sample)))
        Assert.False(File.Exists(pdfPath))
    End Sub

    <Fact>
    Public Sub FailureIsReportedInMessageBox()
        ' The box text begins with the exception's type name. An empty file exists, so the output
        ' file is created before the XML is parsed.
        Assert.StartsWith("System.Xml.XmlException", Assert.Single(Report("<DATABASE Name=")))
        Assert.Equal(0, New FileInfo(pdfPath).Length)
        ' The failed run must not keep the file open.
        File.Open(pdfPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub TableWithoutNameFails()
        ' A TABLE element with no Name attribute stops the run, and the box shows the exception.
        Assert.StartsWith("System.NullReferenceException", Assert.Single(Report("<DATABASE Name='D' Report_Created_On='x'><TABLE Created_On='y'/></DATABASE>")))
    End Sub

    <Fact>
    Public Sub HeadingsOnlyForWhatExists()
        ' A database with no Server attribute and sections holding only their names.
        Report("<DATABASE Name='D' Report_Created_On='x'><TABLE Name='T' Created_On='y'><COLUMN Column_Name='c'/></TABLE>" &
               "<VIEW Name='V'/><STOREDPROCEDURE Name='P'/></DATABASE>")
        Dim all As String = String.Join("", Pages())
        Assert.Contains("(1 . T)Tj", all)
        Assert.Contains("(1. P)Tj", all)
        ' None of these headings may appear when the XML has no matching attribute or child
        ' elements.
        For Each heading As String In {"(Server Name", "(Indexes)", "(Foreign Keys)", "(Privileges)", "(Dependencies)"}
            Assert.DoesNotContain(heading, all)
        Next
    End Sub
End Class

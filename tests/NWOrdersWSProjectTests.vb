Imports System.IO
Imports Xunit

' Part 003's form code hosted by the InfoPath stand-in with its template and data, the NWOrdersWS
' stand-in behind its data connections (its data file made afresh in each test's work folder).
Public Class NWOrdersWSProjectTests
    Inherits HostTest
    ''' <summary>
    ''' Part climbs four folders from the test assembly; Run sees that Document is still Nothing and
    ''' opens this template itself.
    ''' </summary>
    Private Shared ReadOnly Form As String = "open " & Part("003_NWOrdersWSProject/manifest.xsf")
    ''' <summary>
    ''' The s0 prefix comes from the form class's InfoPathNamespace attribute, which XDocument
    ''' registers in its namespace manager.
    ''' </summary>
    Private Const Detail As String = "//s0:OrderDetail"

    ''' <summary>
    ''' Reads the form currently in front, which is the Document that the last Run left.
    ''' </summary>
    Private Function Value(ByVal xpath As String) As String
        Return Document.DOM.selectSingleNode(xpath).text
    End Function

    <Fact> Public Sub OpensOverEveryAdapterAndShowsTheTotal()
        ' Equality rather than Contains shows that loading prints nothing but the one expression
        ' line: no alert and no other output.
        Assert.Equal("ExtendedTotal: $440.00" & Environment.NewLine, Run("", Form))
    End Sub

    <Fact> Public Sub CustomerIdIsUpperCased()
        ' The form's change handler rewrites the value that was typed.
        Run("", Form, "set //s0:CustomerID vinet2")
        Assert.Equal("VINET2", Value("//s0:CustomerID"))
    End Sub

    <Fact> Public Sub BlankDatesBecomeTheMarker()
        ' Both the full and the date-only form of year 1 are replaced by the marker value.
        Run("", Form, "set //s0:RequiredDate 0001-01-01T00:00:00.0000000", "set //s0:ShippedDate 0001-01-01")
        Assert.Equal("2001-01-01T00:00:00", Value("//s0:RequiredDate"))
        Assert.Equal("2001-01-01T00:00:00", Value("//s0:ShippedDate"))
    End Sub

    <Fact> Public Sub FocusOnOrderIdDefaultsTheDatesOrAlerts()
        ' Focusing raises OnContextChange; dates holding the marker are replaced by now and by now
        ' plus seven days, and the one-minute window allows for the time the test takes.
        Run("", Form, "set //s0:OrderDate 2001-01-01T00:00:00", "set //s0:RequiredDate 2001-01-01T00:00:00", "focus //s0:intOrderID")
        Assert.InRange(Date.Parse(Value("//s0:OrderDate")), Now.AddMinutes(-1), Now)
        Assert.InRange(Date.Parse(Value("//s0:RequiredDate")), Now.AddDays(7).AddMinutes(-1), Now.AddDays(7))
        ' This second Run keeps the same form; with RequiredDate gone, the handler's
        ' null-reference failure comes back as an alert, because Run would throw if the exception
        ' escaped Raise.
        Assert.Contains("Alert: Object reference not set", Run("", "delete //s0:RequiredDate", "focus //s0:intOrderID"))
    End Sub

    <Fact> Public Sub ExtendedTotalSumsTheDiscountedLines()
        ' Deleting [3] before [2] keeps the second index valid; the one line left then totals 10 ×
        ' 14.00 × 0.85 = 119.00.
        Dim printed As String = Run("", Form, "delete " & Detail & "[3]", "delete " & Detail & "[2]", "set " & Detail & "/s0:Quantity 10", "set " & Detail & "/s0:Discount 0.15")
        Assert.EndsWith("ExtendedTotal: $119.00" & Environment.NewLine, printed)
        ' EndsWith is used because the total is printed again after every change to its input;
        ' with no lines left it is zero.
        Assert.EndsWith("ExtendedTotal: $0.00" & Environment.NewLine, Run("", "delete " & Detail))
    End Sub

    <Fact> Public Sub DuplicateProductIsRefusedOthersTaken()
        Dim printed As String = Run("", Form, "set " & Detail & "[2]/s0:ProductID 11")
        Assert.Contains("Alert: You have already added Product ID 11 to this order.", printed)
        Assert.Contains("revert to its original value (42)", printed)
        Assert.Equal("42", Value(Detail & "[2]/s0:ProductID"))
        Assert.DoesNotContain("Alert", Run("", "set " & Detail & "[2]/s0:ProductID 2", "set " & Detail & "[3]/s0:ProductID 99"))
        Assert.Equal("99", Value(Detail & "[3]/s0:ProductID"))
        Assert.DoesNotContain("Alert", Run("", "delete " & Detail & "[1]", "set " & Detail & "[1]/s0:ProductID 11"))
        Assert.Equal("11", Value(Detail & "[1]/s0:ProductID"))
    End Sub

    <Fact> Public Sub OrderIdChangeEmptiesTheProductList()
        ' Changing the order's OrderID empties the form's record of products, so 11 is accepted
        ' here.
        Assert.DoesNotContain("Alert", Run("", Form, "set //s0:GetOrderSPResult/s0:OrderID 10249", "set " & Detail & "[2]/s0:ProductID 11"))
        Assert.Equal("11", Value(Detail & "[2]/s0:ProductID"))
    End Sub

    <Fact> Public Sub ProductChangeCopiesItsPrice()
        ' The price comes from the products data object, which the adapter marked
        ' dataObject="true" queried at load.
        Run("", Form, "set " & Detail & "[1]/s0:ProductID 51")
        Assert.Equal("53.00", Value(Detail & "[1]/s0:UnitPrice"))
        Run("", "set " & Detail & "[2]/s0:ProductID 50")
        Assert.Equal("9.80", Value(Detail & "[2]/s0:UnitPrice"))
    End Sub

    <Fact> Public Sub TwentySixthLineIsRefused()
        ' The form opens with three lines, so 22 inserts reach 25; each insert clones the last row
        ' and strips its text.
        Dim inserts As String() = Enumerable.Repeat("insert " & Detail, 22).ToArray()
        Assert.DoesNotContain("Alert", Run("", {Form}.Concat(inserts).ToArray()))
        ' The refused insert is undone by Changed, which removes the row again, so the count stays
        ' at 25.
        Assert.Contains("Alert: The maximum number of line items per order is 25.", Run("", "insert " & Detail))
        Assert.Equal(25, Document.DOM.selectNodes(Detail).length)
    End Sub

    <Fact> Public Sub BlankedDetailOrderIdTakesTheRememberedOrderId()
        ' With no OrderID remembered yet, a blanked line stays blank.
        Run("", Form, "set " & Detail & "[3]/s0:OrderID")
        Assert.Equal("", Value(Detail & "[3]/s0:OrderID"))
        Dim printed As String = Run("", "set " & Detail & "[1]/s0:OrderID 10248", "set " & Detail & "[2]/s0:OrderID", "insert " & Detail, "set " & Detail & "[4]/s0:OrderID")
        Assert.DoesNotContain("Alert", printed)
        Assert.Equal("10248", Value(Detail & "[2]/s0:OrderID"))
        Assert.Equal("10248", Value(Detail & "[4]/s0:OrderID"))
    End Sub

    <Fact> Public Sub UpdateAndInsertGoThroughTheServiceOrAlertItsFault()
        ' The order is sent to UpdateOrInsertOrderSP under its existing id, so the stored order is
        ' replaced.
        Assert.Contains("Alert: Order 10248 successfully updated ", Run("", Form, "set //s0:CustomerID hanar", "click btnUpdate"))
        Assert.Contains("by the UpdateOrInsertOrderSP Web method of the NWOrdersWS Web service at http://localhost/NWOrdersWS/NWOrdersWS.asmx?WSDL.", Run("", "click btnUpdate"))
        ' Insert lets the service pick the next id: the seeded maximum, 10249, plus one gives
        ' 10250, which the form writes back into the data.
        Assert.Contains("Alert: Order 10250 successfully inserted ", Run("", "click btnInsert"))
        Assert.Equal("10250", Value("//s0:GetOrderSPResult/s0:OrderID"))
        ' HostTest moves each test into a new temporary folder, so the service creates its data
        ' file afresh there.
        Dim stored As String = File.ReadAllText("NWOrdersWS.xml")
        Assert.Matches("<OrderID>10248</OrderID>\s*<CustomerID>HANAR</CustomerID>", stored)
        Assert.Contains("<OrderID>10250</OrderID>", stored)
        ' The service throws for an id it does not hold, and the form shows that message as an
        ' alert.
        Assert.Contains("Alert: Order 99999 does not exist.", Run("", "set //s0:GetOrderSPResult/s0:OrderID 99999", "click btnUpdate"))
    End Sub
End Class

' Stand-in for the maker's GBasic assembly: collections and the G7 ticket code with its usage.
Namespace GBasic

    ''' <summary>
    ''' A typed collection indexed from 1, as VB6 collections were.
    ''' </summary>
    Public Class GGenericCollection(Of T)
        Implements IEnumerable(Of T)

        Private ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return Items(Index - 1)
            End Get
        End Property

        Public Sub Add(ByVal Item As T)
            Items.Add(Item)
        End Sub

        ''' <summary>
        ''' The VB6 form: Before or After, when given, is the 1-based index to insert at or after.
        ''' </summary>
        Public Sub Add(ByVal Item As T, ByVal Key As Object, ByVal Before As Object, ByVal After As Object)
            If Before IsNot Nothing Then
                Items.Insert(CInt(Before) - 1, Item)
            ElseIf After IsNot Nothing Then
                Items.Insert(CInt(After), Item)
            Else
                Items.Add(Item)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A G7 ticket: company, product code and usage. The G7 ticket code is the product code
    ''' followed by the usage digit ("SKI3" is product "SKI", usage 3).
    ''' </summary>
    <Serializable>
    Public Class GTicketCodeUsage
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Usage As Short

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Splits a G7 ticket code: a last character that is a digit is the usage; otherwise the
        ''' usage is 0.
        ''' </summary>
        Public Sub New(ByVal CompanyCode As String, ByVal TicketCode As String)
            Me.CompanyCode = CompanyCode
            Code = TicketCode
            If TicketCode.Length > 1 AndAlso Char.IsDigit(TicketCode(TicketCode.Length - 1)) Then
                Code = TicketCode.Substring(0, TicketCode.Length - 1)
                Usage = CShort(AscW(TicketCode(TicketCode.Length - 1)) - AscW("0"c))
            End If
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As GTicketCodeUsage = TryCast(obj, GTicketCodeUsage)
            Return other IsNot Nothing AndAlso other.CompanyCode = CompanyCode AndAlso other.Code = Code AndAlso other.Usage = Usage
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (CompanyCode & "|" & Code & "|" & Usage).GetHashCode()
        End Function

    End Class

    <Serializable>
    Public Class GTicketCodeUsageCollection
        Inherits List(Of GTicketCodeUsage)
    End Class

    ''' <summary>
    ''' A list of items for a selection list.
    ''' </summary>
    Public Class GItemList
        Inherits List(Of String)
    End Class

    Public Class GCollectionString
        Inherits List(Of String)
    End Class

End Namespace

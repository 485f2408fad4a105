' Stand-in for the maker's GBasic assembly: nullable value holders and their SQL forms.
' VBtoSQL gives a literal ready to put in a statement ("NULL" when unset); SQLToVB loads a database
' value or a result-set column (DBNull gives unset).
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GBasic

    Friend Module GSQLValue
        ''' <summary>The value of a result-set column, or the value itself.</summary>
        Friend Function Unwrap(ByVal ValueOrColumn As Object) As Object
            Dim column As GMDBColumn = TryCast(ValueOrColumn, GMDBColumn)
            If column IsNot Nothing Then Return column.Value
            If ValueOrColumn Is Nothing Then Return DBNull.Value
            Return ValueOrColumn
        End Function
    End Module

    ''' <summary>
    ''' A text; the empty text is NULL in SQL.
    ''' </summary>
    <Serializable>
    Public Class GBString
        Public Value As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal Value As String)
            Me.Value = If(Value, "")
        End Sub

        Public Function VBtoSQL() As String
            Return VBtoSQL(Value)
        End Function

        Public Shared Function VBtoSQL(ByVal Value As String) As String
            If String.IsNullOrEmpty(Value) Then Return "NULL"
            Return "'" & Value.Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' The comparison with its operator, padded with blanks: " ='X' " or " IS NULL ".
        ''' </summary>
        Public Function VBtoSQLEgal() As String
            Return VBtoSQLEgal(Value)
        End Function

        Public Shared Function VBtoSQLEgal(ByVal Value As String) As String
            If String.IsNullOrEmpty(Value) Then Return " IS NULL "
            Return " =" & VBtoSQL(Value) & " "
        End Function

        Public Sub SQLToVB(ByVal ValueOrColumn As Object)
            Value = ConvertFromSQL(ValueOrColumn)
        End Sub

        Public Shared Function ConvertFromSQL(ByVal ValueOrColumn As Object) As String
            Dim v As Object = Unwrap(ValueOrColumn)
            If IsDBNull(v) Then Return ""
            Return CStr(v)
        End Function

        ''' <summary>
        ''' 1-based position of the Occurrence-th Search in the value; 0 when there is none.
        ''' </summary>
        Public Function Position(ByVal Search As String, Optional ByVal Occurrence As Integer = 1) As Integer
            Dim pos As Integer = 0
            For i As Integer = 1 To Occurrence
                pos = InStr(pos + 1, Value, Search, CompareMethod.Binary)
                If pos = 0 Then Return 0
            Next
            Return pos
        End Function

        Public Function LastPosition(ByVal Search As String) As Integer
            Return InStrRev(Value, Search, -1, CompareMethod.Binary)
        End Function

        ''' <summary>
        ''' Splits the value after position Pos: Left gets the first Pos characters, Right the rest.
        ''' </summary>
        Public Sub Cut(ByVal Pos As Integer, ByRef Left As String, ByRef Right As String)
            Left = Strings.Left(Value, Pos)
            Right = Mid(Value, Pos + 1)
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    Public Class GBBoolean
        Public Value As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal Value As Boolean)
            Me.Value = Value
        End Sub

        Public Function VBtoSQL(ByVal BaseType As GDeclaration.EDBDriverType) As String
            Return VBtoSQL(Value, BaseType)
        End Function

        ''' <summary>
        ''' Access writes True as -1, SQL Server as 1; False is 0 on both.
        ''' </summary>
        Public Shared Function VBtoSQL(ByVal Value As Boolean, ByVal BaseType As GDeclaration.EDBDriverType) As String
            If Not Value Then Return "0"
            Return If(BaseType = GDeclaration.EDBDriverType.EDBSQLServer, "1", "-1")
        End Function

        ''' <summary>
        ''' Any non-zero number or True reads as True; NULL reads as False.
        ''' </summary>
        Public Sub SQLToVB(ByVal ValueOrColumn As Object, ByVal BaseType As GDeclaration.EDBDriverType)
            Dim v As Object = Unwrap(ValueOrColumn)
            Value = Not IsDBNull(v) AndAlso CBool(v)
        End Sub
    End Class

    Public Class GBDouble
        Private MyValue As Double
        Private MyIsNull As Boolean = True

        Public Property Value As Double
            Get
                Return MyValue
            End Get
            Set(ByVal v As Double)
                MyValue = v
                MyIsNull = False
            End Set
        End Property

        Public ReadOnly Property DoubleIsNull As Boolean
            Get
                Return MyIsNull
            End Get
        End Property

        Public Sub SetNull()
            MyValue = 0
            MyIsNull = True
        End Sub

        Public Function VBtoSQL() As String
            If MyIsNull Then Return "NULL"
            Return MyValue.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Public Sub SQLToVB(ByVal ValueOrColumn As Object)
            Dim v As Object = Unwrap(ValueOrColumn)
            If IsDBNull(v) Then
                SetNull()
            Else
                Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A 32-bit whole number that may be unset (the VB6 Long).
    ''' </summary>
    Public Class GBLong
        Private MyValue As Integer
        Private MyIsNull As Boolean = True

        Public Property Value As Integer
            Get
                Return MyValue
            End Get
            Set(ByVal v As Integer)
                MyValue = v
                MyIsNull = False
            End Set
        End Property

        Public Sub SetNull()
            MyValue = 0
            MyIsNull = True
        End Sub

        Public Function VBtoSQL() As String
            If MyIsNull Then Return "NULL"
            Return MyValue.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Sub SQLToVB(ByVal ValueOrColumn As Object)
            Dim v As Object = Unwrap(ValueOrColumn)
            If IsDBNull(v) Then
                SetNull()
            Else
                Value = CInt(v)
            End If
        End Sub
    End Class

    Public Class GBInteger
        Public Value As Short

        Public Function VBtoSQL() As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' SQL forms of Integer? (Nothing is NULL).
    ''' </summary>
    Public Class GBIntNullable
        Public Shared Function VBtoSQL(ByVal Value As Integer?) As String
            If Not Value.HasValue Then Return "NULL"
            Return Value.Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function SQLToVB(ByVal ValueOrColumn As Object) As Integer?
            Dim v As Object = Unwrap(ValueOrColumn)
            If IsDBNull(v) Then Return Nothing
            Return CInt(v)
        End Function
    End Class

    Public Module GBIntNullableExtensions
        <Extension>
        Public Function VBtoSQL(ByVal Value As Integer?) As String
            Return GBIntNullable.VBtoSQL(Value)
        End Function
    End Module

    ''' <summary>
    ''' A date that may be null.
    ''' </summary>
    <Serializable>
    Public Class GBDate
        Private MyValue As Date
        Private MyIsNull As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(ByVal Value As Date)
            Me.Value = Value
        End Sub

        Public Property Value As Date
            Get
                Return MyValue
            End Get
            Set(ByVal v As Date)
                MyValue = v
                MyIsNull = False
            End Set
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return MyIsNull
            End Get
        End Property

        Public Sub SetDateTimeNull()
            MyValue = Date.MinValue
            MyIsNull = True
        End Sub

        Public Shared Function StartOfDay(ByVal Value As Date) As Date
            Return Value.Date
        End Function

        ''' <summary>The last second of the held day.</summary>
        Public Function EndOfDay() As Date
            Return MyValue.Date.AddDays(1).AddSeconds(-1)
        End Function
    End Class

End Namespace

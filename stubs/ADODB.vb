' Stand-in for ADO (ADODB), which cannot be had here: a Recordset over a System.Data DataTable, with
' the members the add-in calls; System.Data does the filtering and the searching.
Imports System.Data

Namespace ADODB

    Public Class Recordset
        Private ReadOnly m_table As DataTable
        Private m_rows As DataRow()
        Private m_position As Integer
        Private m_filter As Object = ""

        Public Sub New(table As DataTable)
            m_table = table
            m_rows = table.Select()
        End Sub

        ''' <summary>The field of the current row, by column index or name.</summary>
        Public ReadOnly Property Fields(Index As Object) As Field
            Get
                Dim column As DataColumn = If(TypeOf Index Is String, m_table.Columns(CStr(Index)), m_table.Columns(CInt(Index)))
                Return New Field(m_rows(m_position)(column))
            End Get
        End Property

        ''' <summary>The rows that pass the current Filter.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return m_rows.Length
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return m_position >= m_rows.Length
            End Get
        End Property

        Public Sub MoveFirst()
            m_position = 0
        End Sub

        Public Sub MoveNext()
            m_position += 1
        End Sub

        ''' <summary>Moves forward from the current row to the first that meets the criteria, else to EOF.</summary>
        Public Sub Find(Criteria As String)
            Dim matches As New HashSet(Of DataRow)(m_table.Select(Criteria))
            Do While Not EOF AndAlso Not matches.Contains(m_rows(m_position))
                m_position += 1
            Loop
        End Sub

        ''' <summary>An expression in System.Data's syntax; setting it moves to the first row that passes.</summary>
        Public Property Filter As Object
            Get
                Return m_filter
            End Get
            Set(value As Object)
                m_filter = value
                m_rows = m_table.Select(CStr(value))
                m_position = 0
            End Set
        End Property
    End Class

    Public Class Field
        Friend Sub New(value As Object)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Object
    End Class

End Namespace

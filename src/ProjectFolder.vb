''' <summary>
''' Typed DataSet of a project folder's Project.xml: the project row, its documents, notes and
''' tasks. WriteXml writes it, and ReadXml reads it back into the same tables.
''' </summary>
Public Class ProjectFolder
    Inherits DataSet

    ''' <summary>
    ''' The four table fields are created once in the constructor and are also the members of
    ''' Tables, so each property always returns the same instance that Tables holds and that
    ''' WriteXml and ReadXml use.
    ''' </summary>
    Private tableProject As ProjectDataTable
    Private tableDocument As DocumentDataTable
    Private tableNote As NoteDataTable
    Private tableTask As TaskDataTable

    ''' <summary>
    ''' The name "ProjectFolder" is the DataSet name, which becomes the root element when the set is
    ''' written as XML. Each table's name becomes the element name of its rows.
    ''' </summary>
    Public Sub New()
        MyBase.New("ProjectFolder")
        tableProject = New ProjectDataTable
        tableDocument = New DocumentDataTable
        tableNote = New NoteDataTable
        tableTask = New TaskDataTable
        Tables.Add(tableProject)
        Tables.Add(tableDocument)
        Tables.Add(tableNote)
        Tables.Add(tableTask)
    End Sub

    Public ReadOnly Property Project() As ProjectDataTable
        Get
            Return tableProject
        End Get
    End Property

    Public ReadOnly Property Document() As DocumentDataTable
        Get
            Return tableDocument
        End Get
    End Property

    Public ReadOnly Property Note() As NoteDataTable
        Get
            Return tableNote
        End Get
    End Property

    Public ReadOnly Property Task() As TaskDataTable
        Get
            Return tableTask
        End Get
    End Property

    ''' <summary>
    ''' None of these columns sets AllowDBNull to False, so each column may hold DBNull. There is
    ''' also no key, so duplicate project rows are accepted.
    ''' </summary>
    Public Class ProjectDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Project")
            Columns.Add("name", GetType(String))
            Columns.Add("createdby", GetType(String))
            Columns.Add("date", GetType(Date))
            Columns.Add("scenario", GetType(String))
        End Sub

        ''' <summary>
        ''' This returns Rows(index) directly, so an index at or past the row count throws,
        ''' including Item(0) on an empty table.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As DataRow
            Get
                Return Rows(index)
            End Get
        End Property

        ''' <summary>
        ''' NewRow only builds a detached row with this table's columns. The row is not in Rows
        ''' until AddProjectRow is called, so a row that is filled but never added is never written.
        ''' </summary>
        Public Function NewProjectRow() As DataRow
            Return NewRow()
        End Function

        Public Sub AddProjectRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class DocumentDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Document")
            Columns.Add("name", GetType(String))
            Columns.Add("file", GetType(String))
            Columns.Add("type", GetType(String))
        End Sub

        Public Function NewDocumentRow() As DataRow
            Return NewRow()
        End Function

        Public Sub AddDocumentRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class NoteDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Note")
            ' NoteID numbers new rows itself, starting at 1 and stepping by the default of 1. The
            ' first added note gets 1, the next gets 2, and so on.
            With Columns.Add("NoteID", GetType(Integer))
                .AutoIncrement = True
                .AutoIncrementSeed = 1
            End With
            Columns.Add("Text", GetType(String))
            Columns.Add("CreatedBy", GetType(String))
            Columns.Add("NoteDate", GetType(Date))
        End Sub

        Public Function NewNoteRow() As DataRow
            Return NewRow()
        End Function

        Public Sub AddNoteRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

    Public Class TaskDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Task")
            ' TaskID numbers rows in the same way as NoteID, starting at 1.
            With Columns.Add("TaskID", GetType(Integer))
                .AutoIncrement = True
                .AutoIncrementSeed = 1
            End With
            Columns.Add("Text", GetType(String))
            Columns.Add("CreatedBy", GetType(String))
            Columns.Add("TaskDate", GetType(Date))
            ' When a column holds DBNull, DataSet.WriteXml leaves that element out. As a result, a
            ' task with no CompletedDate has no CompletedDate element in the file.
            Columns.Add("Completed", GetType(Boolean))
            Columns.Add("CompletedDate", GetType(Date))
            Columns.Add("CompletedBy", GetType(String))
        End Sub

        Public Function NewTaskRow() As DataRow
            Return NewRow()
        End Function

        Public Sub AddTaskRow(ByVal row As DataRow)
            Rows.Add(row)
        End Sub
    End Class

End Class

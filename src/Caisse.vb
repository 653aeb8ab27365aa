Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' LINQ to SQL mapping of dbo.Caisse, one row per till and day of a shop, with its tickets.
''' </summary>
<Table([Name]:="dbo.Caisse")> _
Public Class Caisse
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' Primary key filled by the database. LINQ to SQL writes straight into this field (Storage)
    ''' when it loads or inserts a row, so those writes raise no events.
    ''' </summary>
    Private _id As Integer

    Private _date As Date

    Private _idMag As Integer

    Private _Tickets As EntitySet(Of Ticket)

    ''' <summary>
    ''' One shared instance with an empty property name goes with every PropertyChanging event, so
    ''' handlers learn that the object will change but not which property.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Public Sub New()
        MyBase.New()
        ' Adding or removing a ticket here sets or clears that ticket's Caisse, so both ends of
        ' the association stay in step.
        Me._Tickets = New EntitySet(Of Ticket)(AddressOf Me.attach_Tickets, AddressOf Me.detach_Tickets)
    End Sub

    ''' <summary>
    ''' IsDbGenerated with AutoSync.OnInsert means the id is left out of the INSERT and read back
    ''' into _id once SubmitChanges has inserted the row. Until then a new Caisse has id 0.
    ''' </summary>
    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            ' Changing fires before the write and Changed after it, and neither fires for an equal
            ' value, so setting 5 over 5 is silent.
            If ((Me._id = value) = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    <Column(Storage:="_date", DbType:="DateTime NOT NULL")> _
    Public Property [date]() As Date
        Get
            Return Me._date
        End Get
        Set(ByVal value As Date)
            If ((Me._date = value) = False) Then
                Me.SendPropertyChanging()
                Me._date = value
                Me.SendPropertyChanged("date")
            End If
        End Set
    End Property

    <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
    Public Property idMag() As Integer
        Get
            Return Me._idMag
        End Get
        Set(ByVal value As Integer)
            If ((Me._idMag = value) = False) Then
                Me.SendPropertyChanging()
                Me._idMag = value
                Me.SendPropertyChanged("idMag")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the tickets whose idCaisse equals this row's id.
    ''' </summary>
    <Association(Name:="Caisse_Ticket", Storage:="_Tickets", ThisKey:="id", OtherKey:="idCaisse")> _
    Public Property Tickets() As EntitySet(Of Ticket)
        Get
            Return Me._Tickets
        End Get
        Set(ByVal value As EntitySet(Of Ticket))
            ' Assign swaps the contents but keeps the set itself, so the attach and detach
            ' callbacks from the constructor keep running for each ticket added or removed.
            Me._Tickets.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing) = False) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub

    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
        If ((Me.PropertyChangedEvent Is Nothing) = False) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ''' <summary>
    ''' The EntitySet runs this for each ticket added. This Caisse reports its change before the
    ''' ticket's back-reference is set.
    ''' </summary>
    Private Sub attach_Tickets(ByVal entity As Ticket)
        Me.SendPropertyChanging()
        entity.Caisse = Me
    End Sub

    Private Sub detach_Tickets(ByVal entity As Ticket)
        Me.SendPropertyChanging()
        entity.Caisse = Nothing
    End Sub
End Class

Option Strict Off
Option Explicit On

'''<summary>
'''Classe de contexte de données fortement typée pour la base de données ''Detail''.
'''</summary>
<Global.System.Data.Linq.Mapping.DatabaseAttribute([Name]:="Detail")>  _
Partial Public Class dcCaisseDataContext
    Inherits Global.System.Data.Linq.DataContext
    
    Private Shared mappingSource As Global.System.Data.Linq.Mapping.MappingSource = New Global.System.Data.Linq.Mapping.AttributeMappingSource()
    
    #Region "Extensibilité de la méthode de définition"
    Partial Private Sub OnCreated()
    End Sub
    #End Region
    
    Public Sub New()
        MyBase.New(My.MySettings.Default.DetailConnectionString, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As Global.System.Data.IDbConnection)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As String, ByVal mappingSource As Global.System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As Global.System.Data.IDbConnection, ByVal mappingSource As Global.System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public ReadOnly Property Caisses() As Global.System.Data.Linq.Table(Of Caisse)
        Get
            Return Me.GetTable(Of Caisse)
        End Get
    End Property
    
    Public ReadOnly Property FournMags() As Global.System.Data.Linq.Table(Of FournMag)
        Get
            Return Me.GetTable(Of FournMag)
        End Get
    End Property
    
    Public ReadOnly Property Tickets() As Global.System.Data.Linq.Table(Of Ticket)
        Get
            Return Me.GetTable(Of Ticket)
        End Get
    End Property
End Class

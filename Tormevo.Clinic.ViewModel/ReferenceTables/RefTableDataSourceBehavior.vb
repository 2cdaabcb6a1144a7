Imports System.ComponentModel

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' A resource that gives views the reference table named by its BindingKey: its entries, or for
    ''' the key "ReferenceTables" the list of the tables (DataSource.RefTableList).
    ''' </summary>
    Public Class RefTableDataSourceBehavior
        Inherits DependencyObject
        Implements INotifyPropertyChanged

#Region "Fields"
        Private m_BindingKey As String
#End Region

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        Public Property BindingKey As String
            Get
                Return m_BindingKey
            End Get
            Set(value As String)
                m_BindingKey = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DataSource"))
            End Set
        End Property

        ''' <summary>The entries of the table (a list of ReferenceItem), or the catalog of tables.</summary>
        Public ReadOnly Property DataSource As Object
            Get
                If String.Equals(m_BindingKey, "ReferenceTables", StringComparison.OrdinalIgnoreCase) Then
                    If ReferenceTables.Catalog.RefTableList.Count = 0 Then ReferenceTables.LoadCatalog()
                    Return ReferenceTables.Catalog
                End If
                Return ReferenceTables.GetList(m_BindingKey)
            End Get
        End Property
#End Region

    End Class

End Namespace

Namespace Tormevo.Clinic.ViewModel

    ''' <summary>
    ''' Who created and who last changed the record a popup shows, and when; the popup's audit
    ''' button shows them.
    ''' </summary>
    Public Class AuditDetails
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Backing fields for the four audit values; they are written only through their
        ''' properties, so bound views hear of every change.
        ''' </summary>
        Private m_CreatedBy As String
        ''' <summary>
        ''' Nullable, so a missing creation time stays Nothing instead of a default date.
        ''' </summary>
        Private m_CreatedDate As Date?
        Private m_ModifiedBy As String
        Private m_ModifiedDate As Date?

        Public Property CreatedBy As String
            Get
                Return m_CreatedBy
            End Get
            Set(value As String)
                m_CreatedBy = value
                ' Raised on every set, even when the value is unchanged; the string must match the
                ' property's name, or bound views are not refreshed.
                RaisePropertyChanged("CreatedBy")
            End Set
        End Property

        Public Property CreatedDate As Date?
            Get
                Return m_CreatedDate
            End Get
            Set(value As Date?)
                m_CreatedDate = value
                RaisePropertyChanged("CreatedDate")
            End Set
        End Property

        Public Property ModifiedBy As String
            Get
                Return m_ModifiedBy
            End Get
            Set(value As String)
                m_ModifiedBy = value
                RaisePropertyChanged("ModifiedBy")
            End Set
        End Property

        ''' <summary>
        ''' Like CreatedDate, this is Nothing until a value is set.
        ''' </summary>
        Public Property ModifiedDate As Date?
            Get
                Return m_ModifiedDate
            End Get
            Set(value As Date?)
                m_ModifiedDate = value
                RaisePropertyChanged("ModifiedDate")
            End Set
        End Property

    End Class

End Namespace

' Describes a contact-information change that names presence availability as the only changed
' item.
Imports Microsoft.Office.Uc

Friend Class MyContactInformationChangedEventData
    Implements ContactInformationChangedEventData

    Public ReadOnly Property ChangedContactInformation() As ContactInformationType() Implements ContactInformationChangedEventData.ChangedContactInformation
        Get
            ' A fresh one-element array is built on each read, so a caller that edits it cannot
            ' affect later reads.
            Dim m_return(0) As ContactInformationType
            m_return(0) = ContactInformationType.ucPresenceAvailability
            Return m_return
        End Get
    End Property

End Class

Namespace ElnetoInterfaceEngine

    Public Class EventSelectors

        ''' <summary>
        ''' The events a module can subscribe to and receive in YSItemEvent. Names that mean the
        ''' same event share one value.
        ''' </summary>
        Public Enum EventSelectorType
            EventSelector_Unknown = 0
            olItemAdd = 1
            olItemChange = 2
            olItemRemove = 3
            olItemSend = 4
            olItemReminder = 5
            olFolderMappedEmailReceived = olItemAdd
            olFolderContactReceived = 7
            olFolderCalendarItemReceived = 8
            ExpFolderSwitch = 9
            EventSelectorItemisOpen = 10
            ysEventSelectorOfReadItem = 11
            ysEventSelectorOfMovedItem = 12

            ItemAdd = olItemAdd
            ItemChange = olItemChange
            eCreateMessage = olItemSend
            ysEventSelectorOfUnknown = EventSelector_Unknown
            ysEventSelectorOfCreatedItem = olItemAdd
            ysEventSelectorOfChangeItem = olItemChange
            ysEventSelectorOfDeleteItem = olItemRemove
        End Enum

    End Class

End Namespace

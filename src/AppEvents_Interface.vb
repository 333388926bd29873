' Declares one callback through which implementers receive form events, whose only event type is
' dark mode.
Namespace IB_Data_Feed
    Public Enum FormEventTypes
        feDarkMode
    End Enum


    Public Interface IAppEventsInterface
        Sub AppFormEvent(eType As FormEventTypes)
    End Interface
End Namespace

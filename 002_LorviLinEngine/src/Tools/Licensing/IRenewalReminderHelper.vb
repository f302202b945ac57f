' Shows the license renewal reminder asynchronously, when one is needed.
Namespace Tools.Licensing
Public Interface IRenewalReminderHelper
    Function ShowRenewalReminderIfNeededAsync() As Threading.Tasks.Task
End Interface
End Namespace

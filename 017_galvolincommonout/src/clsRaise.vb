' Declares a delegate for callbacks acting on one image page with caller data.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

Friend Delegate Sub ImagePageOperation(ByVal e As ImagePageOperationArgs, ByVal userdata As Object)

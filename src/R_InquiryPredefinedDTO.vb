' Pairs a predefined dock with the index used to order tabs.
Imports R_Common

Public Class R_InquiryPredefinedDTO

    Public Property lnIndex As Integer
    Public Property loPredefineDock As R_PredefinedDock

End Class

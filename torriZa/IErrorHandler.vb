''' <summary>
''' Declares integer-backed enumerations for tariff, machine status, payment and credit card kinds,
''' plus an interface for building log text and reporting errors by service name.
''' </summary>
Public Enum TariffTypes As Integer

    ''' <summary>
    ''' Values are implicit, so Standard is 0, Premium is 1, and Spare1 through Spare5 take 2
    ''' through 6.
    ''' </summary>
    Standard
    Premium
    Spare1
    Spare2
    Spare3
    Spare4
    Spare5

End Enum

Public Enum StatusTypes As Integer

    Good = 0
    OutOfService = 1
    OutOfCommunication = 2
    CashBoxNearlyFull = 3
    CashBoxFull = 4
    CoinJam = 5
    PaperJam = 6
    PaperLow = 7
    PaperOut = 8

End Enum

Public Enum PaymentTypes As Integer

    Unknown = 0
    Cash = 1
    CreditCard = 2
    DebitCard = 3
    PrepayCard = 4
    RechargableCard = 5

End Enum


Public Enum CreditCardTypes As Integer

    Unknown = 0
    Visa = 1
    Mastercard = 2
    AmericanExp = 3
    CreditSpare1 = 4
    CreditSpare2 = 5
    CreditSpare3 = 6

End Enum

Public Interface IErrorHandler
    Sub BuildLogString(ByVal message As String)
    Sub BuildLogString(ByVal message As String, ByVal writeTimestamp As Boolean)
    ''' <summary>
    ''' Exception and reason both default to Nothing, so a caller may report an error with only a
    ''' service name.
    ''' </summary>
    Sub ProcessError(serviceName As String, Optional exception As Exception = Nothing, Optional reason As String = Nothing)
End Interface

Namespace PayservePaymentIntegration
    ''' <summary>
    ''' Holds the outcome of one payment transaction: an overall code and message, the transaction
    ''' reference and authorisation code, and separate code-and-message pairs for the security code,
    ''' address numerics and postcode numerics results. The class is NotInheritable, while its
    ''' nested result types derive from PayServeResponse.
    ''' </summary>
    Public NotInheritable Class ResponseInfo

        ''' <summary>
        ''' ResponseInfo class used in PayService class to set ResponseInfo object 
        ''' and to refer this object once it returns back
        ''' </summary>
        ''' <remarks>This class is representing transction response and details that we receive from the payservice method.</remarks>
        Public Class PayServeResponse
            ''' <summary>
            ''' Protected so the three result subclasses share this field. As a UShort it holds 0 to
            ''' 65535, and assigning a negative or larger number throws OverflowException.
            ''' </summary>
            Protected _ResponseCode As UShort
            Property ResponseCode() As UShort
                Get
                    Return _ResponseCode
                End Get
                Set(ByVal Value As UShort)
                    _ResponseCode = Value
                End Set
            End Property

            ''' <summary>
            ''' Stays Nothing until set, unlike TransactionReference and AuthCode, which start as
            ''' String.Empty.
            ''' </summary>
            Protected _ResponseMessage As String
            Property ResponseMessage() As String
                Get
                    Return _ResponseMessage
                End Get
                Set(ByVal Value As String)
                    _ResponseMessage = Value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Each result object starts as a new instance, so its ResponseCode can be read without a
        ''' null check unless a caller assigns Nothing through the setter.
        ''' </summary>
        Private _PayServeResponseObject As New PayServeResponse()
        Property PayServeResponseObject() As PayServeResponse
            Get
                Return _PayServeResponseObject
            End Get
            Set(ByVal Value As PayServeResponse)
                _PayServeResponseObject = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as String.Empty so an unset value reads as empty rather than Nothing.
        ''' </summary>
        Private _TransactionReference As String = String.Empty
        Property TransactionReference() As String
            Get
                Return _TransactionReference
            End Get
            Set(ByVal Value As String)
                _TransactionReference = Value
            End Set
        End Property

        Private _AuthCode As String = String.Empty
        Property AuthCode() As String
            Get
                Return _AuthCode
            End Get
            Set(ByVal Value As String)
                _AuthCode = Value
            End Set
        End Property

        Private _SecurityCodeResultObject As New SecurityCodeResult
        Property SecurityCodeResultObject() As SecurityCodeResult
            Get
                Return _SecurityCodeResultObject
            End Get
            Set(ByVal Value As SecurityCodeResult)
                _SecurityCodeResultObject = Value
            End Set
        End Property

        Private _AddressNumericsResultObject As New AddressNumericsResult
        Property AddressNumericsResultObject() As AddressNumericsResult
            Get
                Return _AddressNumericsResultObject
            End Get
            Set(ByVal Value As AddressNumericsResult)
                _AddressNumericsResultObject = Value
            End Set
        End Property

        Private _PostcodeNumericsResultObject As New PostCodeNumericsResult
        Property PostcodeNumericsResultObject() As PostCodeNumericsResult
            Get
                Return _PostcodeNumericsResultObject
            End Get
            Set(ByVal Value As PostCodeNumericsResult)
                _PostcodeNumericsResultObject = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 0 until a terminal is assigned.
        ''' </summary>
        Private _TerminalId As Integer
        Property TerminalId() As Integer
            Get
                Return _TerminalId
            End Get
            Set(ByVal Value As Integer)
                _TerminalId = Value
            End Set
        End Property

        ''' <summary>
        ''' Limited by UInt16 to 0 through 65535, so a negative or larger number throws
        ''' OverflowException on assignment.
        ''' </summary>
        Private _MessageNumber As UInt16
        Property MessageNumber() As UInt16
            Get
                Return _MessageNumber
            End Get
            Set(ByVal value As UInt16)
                _MessageNumber = value
            End Set
        End Property

        ''' <summary>
        ''' The three result classes add no members. They exist as distinct types, each carrying its
        ''' own inherited ResponseCode and ResponseMessage.
        ''' </summary>
        Public Class SecurityCodeResult
            Inherits PayServeResponse
        End Class

        Public Class AddressNumericsResult
            Inherits PayServeResponse
        End Class

        Public Class PostCodeNumericsResult
            Inherits PayServeResponse
        End Class
    End Class
End Namespace

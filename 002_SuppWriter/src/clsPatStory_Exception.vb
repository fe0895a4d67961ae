''' <summary>
''' Each nested type derives from ApplicationException and carries only a message, so callers tell
''' failures apart by type in Catch clauses.
''' </summary>
Public Class clsPatStory_Exception

#Region "例外クラスの定義"

    ''' <summary>
    ''' Mdb not foundExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class MDBNotFoundException
        Inherits ApplicationException


        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class
    ''' <summary>
    ''' Mdb locjed ExceptionExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class MDBLockedException
        Inherits ApplicationException


        ''' <summary>
        ''' Kept separate from MDBNotFoundException so a locked database can be handled differently
        ''' from a missing one.
        ''' </summary>
        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class

    ''' <summary> File not availableeExceptionクラスのインスタンスを初期化します   
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class FileNotAvailableException
        Inherits ApplicationException


        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class

    ''' <summary>
    ''' File not foundExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class FileNotFoundException
        Inherits ApplicationException


        ''' <summary>
        ''' Derives from ApplicationException, not IOException, so a Catch for
        ''' System.IO.FileNotFoundException or IOException misses it; qualify the name where both
        ''' are in scope.
        ''' </summary>
        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class


    ''' <summary>
    ''' Excel not foundExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class ExcelNotFoundException
        Inherits ApplicationException


        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class

    ''' <summary>
    ''' Excel not availabKle ExceptionExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class ExcelNotAvailableException
        Inherits ApplicationException


        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class

    ''' <summary>
    ''' File used by other processeExceptionクラスのインスタンスを初期化します
    ''' </summary>
    ''' <param name="strMsg">エラーメッセージ</param>
    ''' <remarks></remarks>
    Public Class FileUsingOtherProcessException
        Inherits ApplicationException


        Public Sub New(strMsg As String)
            MyBase.New(strMsg)
        End Sub

    End Class


#End Region

End Class

' Wraps one OleDbConnection to an Access database through the Jet 4.0 OLE DB provider. The
' OpenConnection overloads that take a path or a True flag store the data source and credentials,
' rebuild the connection string in CreateConnection, and then open it. GetData fills a DataTable
' from SQL and by default opens and closes the connection around the call. Database errors are
' caught rather than thrown: the message is saved for ErrorMessage, and the method returns False
' or Nothing. Each operation clears that message when it starts.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Public Class clsOperateMDB
    '***************************************************************************
    '*機能:ACCESSデータベースを操作するクラス
    '***************************************************************************

    'コネクションオブジェクト
    Public mConnection As New OleDbConnection()

    'プロパティ
    Private cPropProvider As String        'プロバイダ名称
    Private mPropDataSource As String      'データソース
    Private mPropUserID As String          'ユーザID
    Private mPropPassword As String        'パスワード
    Private mPropErrorMessage As String    'エラーメッセージ

    ''' <summary>
    ''' The connection string starts empty, so calling the parameterless OpenConnection or
    ''' GetData(strSQL) before a rebuilding overload makes Open fail and return False.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        cPropProvider = "Microsoft.Jet.OLEDB.4.0"
        mPropDataSource = String.Empty
        mPropUserID = String.Empty
        mPropPassword = String.Empty
        mPropErrorMessage = String.Empty
    End Sub

    Public Sub New(ByVal strDataSource As String)
        '新しいインスタンスを構築した時
        Me.New()

        mPropDataSource = strDataSource

    End Sub

    Public ReadOnly Property ErrorMessage() As String
        Get
            '最後に発生したエラーメッセージを返す
            ErrorMessage = mPropErrorMessage

        End Get
    End Property

    ''' <summary>
    ''' Setting DataSource, Password or UserID only stores the value; the connection keeps its old
    ''' string until CreateConnection runs again.
    ''' </summary>
    Public Property DataSource() As String
        Get
            'データソース
            Return (mPropDataSource)

        End Get
        Set(ByVal Value As String)
            mPropDataSource = Value

        End Set
    End Property

    Public Property Password() As String
        Get
            'パスワード
            Return (mPropPassword)

        End Get
        Set(ByVal Value As String)
            mPropPassword = Value

        End Set
    End Property

    Public Property UserID() As String
        Get
            'ユーザID
            Return (mPropUserID)

        End Get
        Set(ByVal Value As String)
            mPropUserID = Value

        End Set
    End Property

    Public Function CloseConnection() As Boolean
        'データベースとの接続を閉じる
        '正常に切断できた場合はTrue、できなかった場合はFalseが返される

        Dim bolFunctionValue As Boolean

        mPropErrorMessage = String.Empty
        bolFunctionValue = True

        ' An already closed connection is left alone, so the method returns True.
        If mConnection.State <> ConnectionState.Closed Then
            Try
                '切断
                mConnection.Close()

            Catch ex As Exception
                'エラー発生
                mPropErrorMessage = ex.Message
                bolFunctionValue = False

            End Try

        End If

        Return (bolFunctionValue)

    End Function

    ''' <summary>
    ''' A plain public method, not IDisposable, so Using cannot call it. Afterwards mConnection is
    ''' Nothing: a rebuilding OpenConnection creates a new object, while the parameterless one
    ''' returns False.
    ''' </summary>
    Public Sub Dispose()
        'メモリの解放

        If (Not mConnection Is Nothing) Then
            'データベースとの接続を閉じる
            CloseConnection()

            OleDbConnection.ReleaseObjectPool()

            mConnection.Dispose()

            mConnection = Nothing

        End If

    End Sub

    Public Function GetData(ByVal strSQL As String) As DataTable
        'データベースからデータを取得する
        'データベースとの接続は操作ごとに開閉する
        'データが取得できた場合は取得したデータが返される
        '取得できなかった場合はNothingが返される

        Return (GetData(strSQL, True))

    End Function

    Public Function GetData(ByVal strSQL As String, ByVal bolOpenConnection As Boolean) As DataTable
        'データベースからデータを取得する
        'データが取得できた場合は取得したデータが返される
        '取得できなかった場合はNothingが返される
        'データベースとの接続は、bolOpenConnectionで指定した値によって操作ごとに開閉するか、そうでないかが決められる

        Dim datFunctionValue As DataTable
        Dim bolFunctionValue As Boolean

        mPropErrorMessage = String.Empty
        bolFunctionValue = True
        datFunctionValue = Nothing

        ' With bolOpenConnection False the caller owns opening and closing, so several queries can
        ' share one connection; if it is closed, Fill opens and closes it itself.
        If bolOpenConnection = True Then
            bolFunctionValue = OpenConnection()

        End If

        If bolFunctionValue = True Then
            Dim oleDta As OleDbDataAdapter = Nothing
            Dim ds As DataSet = Nothing

            Try
                oleDta = New OleDbDataAdapter(strSQL, mConnection)

                ds = New DataSet()
                oleDta.Fill(ds)

                ' Copy detaches the table from ds, which Finally disposes. A statement returning
                ' no result set leaves Tables empty, so Tables(0) throws and Nothing is returned;
                ' a query matching no rows still returns a table with zero rows.
                datFunctionValue = ds.Tables(0).Copy()

            Catch ex As Exception
                'エラー発生
                mPropErrorMessage = ex.Message
                bolFunctionValue = False

            Finally
                '後処理
                If Not oleDta Is Nothing Then
                    oleDta.Dispose()
                    oleDta = Nothing
                End If
                If Not ds Is Nothing Then
                    ds.Clear()
                    ds.Dispose()
                    ds = Nothing
                End If

            End Try

        End If

        ' A failed close after a successful read still counts as failure, so the table is
        ' discarded and Nothing returned.
        If bolOpenConnection = True Then
            If CloseConnection() = False Then
                bolFunctionValue = False
            End If
        End If

        If bolFunctionValue = True Then
            Return (datFunctionValue)
        Else
            If Not datFunctionValue Is Nothing Then
                datFunctionValue.Clear()
                datFunctionValue.Dispose()
                datFunctionValue = Nothing
            End If

            Return (Nothing)
        End If

    End Function

    Public Function OpenConnection() As Boolean
        'データベースと接続する
        '接続・切断の繰り返しを作業ごとに行う

        Dim bolFunctionValue As Boolean
        mPropErrorMessage = String.Empty
        bolFunctionValue = True

        Try
            ' Any state other than Closed, including Open, is left as is and reported as success.
            If mConnection.State = ConnectionState.Closed Then
                '接続が閉じられていたら OpenConnection メソッドを呼び出してデータベースとの接続を試みる
                mConnection.Open()

            End If

        Catch ex As Exception
            'エラー発生
            mPropErrorMessage = ex.Message
            bolFunctionValue = False

        End Try

        Return (bolFunctionValue)
    End Function

    Public Function OpenConnection(ByVal bolCreateConnection As Boolean) As Boolean
        '再作成処理を伴った OpenConnection
        Dim bolFunctionValue As Boolean
        mPropErrorMessage = String.Empty
        bolFunctionValue = True

        If bolCreateConnection = True Then
            bolFunctionValue = CreateConnection()
        End If

        If bolFunctionValue = True Then
            bolFunctionValue = OpenConnection()
        End If

        Return (bolFunctionValue)
    End Function

    ''' <summary>
    ''' Replaces only the data source; user ID and password stored earlier are reused in the rebuilt
    ''' string.
    ''' </summary>
    Public Function OpenConnection(ByVal strDataSource As String) As Boolean

        'データソース
        mPropDataSource = strDataSource

        Return (OpenConnection(True))

    End Function

    Public Function OpenConnection(ByVal strDataSource As String, ByVal strPassword As String) As Boolean

        'データソース
        mPropDataSource = strDataSource
        'パスワード
        mPropPassword = strPassword

        Return (OpenConnection(True))

    End Function

    Public Function OpenConnection(ByVal strDataSource As String, ByVal strUserID As String, ByVal strPassword As String) As Boolean

        'データソース
        mPropDataSource = strDataSource
        'ユーザＩＤ
        mPropUserID = strUserID
        'パスワード
        mPropPassword = strPassword

        Return (OpenConnection(True))

    End Function

    Private Function CreateConnection() As Boolean
        '接続の生成
        'コネクションオブジェクトを生成する

        Dim bolFunctionValue As Boolean
        Dim strTempString As String

        mPropErrorMessage = String.Empty
        bolFunctionValue = True

        ' ConnectionString can only be set on a closed connection; if this close fails, the
        ' assignment below throws and CreateConnection returns False.
        If Not (mConnection Is Nothing) Then
            CloseConnection()

        End If

        If mConnection Is Nothing Then
            'コネクションオブジェクトが生成されていない場合は生成する
            mConnection = New OleDbConnection()
        End If

        If bolFunctionValue = True Then
            '必須プロパティの設定

            strTempString = "Provider=""" & cPropProvider & """;"

            If mPropDataSource.Equals(String.Empty) = False Then

                strTempString += "Data Source=""" & mPropDataSource & """;"

            End If

            'ユーザID
            If mPropUserID.Equals(String.Empty) = False Then
                strTempString += "User ID=" & mPropUserID & ";"
            End If

            'パスワード
            If mPropPassword.Equals(String.Empty) = False Then
                strTempString += "Jet OLEDB:Database Password=" & mPropPassword & ";"
            End If

            Try
                'コネクション文字列の設定
                mConnection.ConnectionString = strTempString

            Catch ex As Exception
                mPropErrorMessage = ex.Message
                bolFunctionValue = False

            End Try

        End If


        Return bolFunctionValue

    End Function

End Class

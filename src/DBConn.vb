' Wraps one database connection whose kind is picked through DBType before OpenDB is called.
' OpenDB fills a connection string from the file, server, name, user and password properties and
' opens an OleDb, Odbc or SqlClient connection to match. LoadData fills a new DataSet table
' through a fresh adapter of the same kind and exposes it as DBTable and DBDataView. Callers pass
' that dataset and adapter back to the matching UpdateData overload to write changes. SQLQuery
' runs statements on the open connection and CloseDB closes it. Every method branches on DBType
' again, so it must stay unchanged between OpenDB and the calls that follow.
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class DBConn
	Public Enum DBTypes
		AccessDB
		SqlServerFile
		SqlServerDB
		MySqlDB
	End Enum
	''' <summary>
	''' Defaults to AccessDB, so an instance opened without setting DBType uses the Jet OLE DB
	''' template.
	''' </summary>
	Private m_DBType As DBTypes = DBTypes.AccessDB
	Public Property DBType() As DBTypes
		Get
			Return Me.m_DBType
		End Get
		Set(ByVal value As DBTypes)
			Me.m_DBType = value
		End Set
	End Property
	''' <summary>
	''' Read by the AccessDB and SqlServerFile branches of OpenDB as the database file path.
	''' </summary>
	Private m_DBFile As String = ""
	Public Property DBFile() As String
		Get
			Return Me.m_DBFile
		End Get
		Set(ByVal value As String)
			Me.m_DBFile = value
		End Set
	End Property
	''' <summary>
	''' Fills %DBNAME% for MySqlDB; for SqlServerDB an empty value leaves InitialCatalog unset, so
	''' the login's default database is used.
	''' </summary>
	Private m_DBName As String = ""
	Public Property DBName() As String
		Get
			Return Me.m_DBName
		End Get
		Set(ByVal value As String)
			Me.m_DBName = value
		End Set
	End Property
	Private m_DBServer As String = ""
	Public Property DBServer() As String
		Get
			Return Me.m_DBServer
		End Get
		Set(ByVal value As String)
			Me.m_DBServer = value
		End Set
	End Property
	''' <summary>
	''' For SqlServerDB, user and password must both be non-empty to use a SQL login; otherwise
	''' integrated security is chosen.
	''' </summary>
	Private m_DBUser As String = ""
	Public Property DBUser() As String
		Get
			Return Me.m_DBUser
		End Get
		Set(ByVal value As String)
			Me.m_DBUser = value
		End Set
	End Property
	Private m_DBPassword As String = ""
	Public Property DBPassword() As String
		Get
			Return Me.m_DBPassword
		End Get
		Set(ByVal value As String)
			Me.m_DBPassword = value
		End Set
	End Property
	''' <summary>
	''' Templates whose %NAME% placeholders OpenDB replaces with String.Replace, inserting property
	''' values as given without quoting.
	''' </summary>
	Private m_ConnStrOle As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=%DBFILE%;Jet OLEDB:Database Password=%DBPASSWORD%"
	Private m_ConnStrMySql As String = "Driver={MySQL ODBC 3.51 Driver};Server=%DBSERVER%;Database=%DBNAME%;UID=%DBUSER%;PWD=%DBPASSWORD%;Options=3"
	''' <summary>
	''' This template uses neither DBServer nor the credentials: it attaches DBFile to the local
	''' SQLEXPRESS instance with Windows authentication.
	''' </summary>
	Private m_ConnStrSql As String = "Data Source=.\SQLEXPRESS;AttachDbFilename=%DBFILE%;Integrated Security=True;User Instance=True"
	''' <summary>
	''' One connection, adapter and command per provider; only those matching DBType are set by
	''' OpenDB, LoadData and SQLQuery.
	''' </summary>
	Private m_ConnOle As System.Data.OleDb.OleDbConnection
	Private m_ConnMySql As System.Data.Odbc.OdbcConnection
	Private m_ConnSql As System.Data.SqlClient.SqlConnection
	Private m_DataAdapterOle As System.Data.OleDb.OleDbDataAdapter
	Private m_DataAdapterMySql As System.Data.Odbc.OdbcDataAdapter
	Private m_DataAdapterSql As System.Data.SqlClient.SqlDataAdapter
	Private m_CommandOle As System.Data.OleDb.OleDbCommand
	Private m_CommandMySql As System.Data.Odbc.OdbcCommand
	Private m_CommandSql As System.Data.SqlClient.SqlCommand
	''' <summary>
	''' Exposed so callers can hand the adapter created by LoadData to UpdateData; each LoadData
	''' call replaces it with a new one.
	''' </summary>
	Public Property DBDataAdapterOle() As System.Data.OleDb.OleDbDataAdapter
		Get
			Return Me.m_DataAdapterOle
		End Get
		Set(ByVal value As System.Data.OleDb.OleDbDataAdapter)
			Me.m_DataAdapterOle = value
		End Set
	End Property
	Public Property DBDataAdapterMySql() As System.Data.Odbc.OdbcDataAdapter
		Get
			Return Me.m_DataAdapterMySql
		End Get
		Set(ByVal value As System.Data.Odbc.OdbcDataAdapter)
			Me.m_DataAdapterMySql = value
		End Set
	End Property
	Public Property DBDataAdapterSql() As System.Data.SqlClient.SqlDataAdapter
		Get
			Return Me.m_DataAdapterSql
		End Get
		Set(ByVal value As System.Data.SqlClient.SqlDataAdapter)
			Me.m_DataAdapterSql = value
		End Set
	End Property
	Private m_DBDataSet As System.Data.DataSet
	Public Property DBDataSet() As System.Data.DataSet
		Get
			Return Me.m_DBDataSet
		End Get
		Set(ByVal value As System.Data.DataSet)
			Me.m_DBDataSet = value
		End Set
	End Property
	Private m_DBDataView As System.Data.DataView
	Public Property DBDataView() As System.Data.DataView
		Get
			Return Me.m_DBDataView
		End Get
		Set(ByVal value As System.Data.DataView)
			Me.m_DBDataView = value
		End Set
	End Property
	Private m_DBTable As System.Data.DataTable
	Public Property DBTable() As System.Data.DataTable
		Get
			Return Me.m_DBTable
		End Get
		Set(ByVal value As System.Data.DataTable)
			Me.m_DBTable = value
		End Set
	End Property
	Private m_DBIdentifier As String = "[]"
	Public Property DBIdentifier() As String
		Get
			Return Me.m_DBIdentifier
		End Get
		Set(ByVal value As String)
			Me.m_DBIdentifier = value
		End Set
	End Property
	Private m_DBWildcard As String = "%"
	Public Property DBWildcard() As String
		Get
			Return Me.m_DBWildcard
		End Get
		Set(ByVal value As String)
			Me.m_DBWildcard = value
		End Set
	End Property


	Public Sub NewDB()

	End Sub

	''' <summary>
	''' Returns True once the chosen connection opens; any exception is shown in a message box and
	''' False is returned instead of throwing.
	''' </summary>
	Public Function OpenDB() As Boolean
		Dim BoolRet As Boolean
		Dim strConn As String
		Dim strConnMySql As String
		Dim strConnSql As String
		Dim builder As SqlClient.SqlConnectionStringBuilder
		Dim strConnStr As String

		Try
			If (Me.m_DBType = DBTypes.AccessDB) Then
				strConn = Me.m_ConnStrOle
				strConn = strConn.Replace("%DBFILE%", Me.m_DBFile)
				strConn = strConn.Replace("%DBPASSWORD%", Me.m_DBPassword)
				Me.m_ConnOle = New System.Data.OleDb.OleDbConnection(strConn)
				Me.m_ConnOle.Open()
				BoolRet = True
			ElseIf (Me.m_DBType = DBTypes.MySqlDB) Then
				strConnMySql = Me.m_ConnStrMySql
				strConnMySql = strConnMySql.Replace("%DBSERVER%", Me.m_DBServer)
				strConnMySql = strConnMySql.Replace("%DBNAME%", Me.m_DBName)
				strConnMySql = strConnMySql.Replace("%DBUSER%", Me.m_DBUser)
				strConnMySql = strConnMySql.Replace("%DBPASSWORD%", Me.m_DBPassword)
				Me.m_ConnMySql = New System.Data.Odbc.OdbcConnection(strConnMySql)
				Me.m_ConnMySql.Open()
				BoolRet = True
			ElseIf (Me.m_DBType = DBTypes.SqlServerFile) Then
				strConnSql = Me.m_ConnStrSql
				strConnSql = strConnSql.Replace("%DBFILE%", Me.m_DBFile)
				Me.m_ConnSql = New System.Data.SqlClient.SqlConnection(strConnSql)
				Me.m_ConnSql.Open()
				BoolRet = True
			ElseIf (Me.m_DBType = DBTypes.SqlServerDB) Then
				' The builder escapes each value itself, unlike the Replace-based templates.
				' Example: DBUser "sa" with an empty DBPassword selects integrated security and
				' sends no user name.
				builder = New SqlConnectionStringBuilder()
				With builder
					.DataSource = Me.m_DBServer
					If Me.m_DBName.Length > 0 Then
						.InitialCatalog = Me.m_DBName
					End If
					' Keeps the password out of the ConnectionString that the opened connection
					' reports back.
					.PersistSecurityInfo = False
					If Me.m_DBUser <> "" And Me.m_DBPassword <> "" Then
						.IntegratedSecurity = False
						.UserID = Me.m_DBUser
						.Password = Me.m_DBPassword
					Else
						.IntegratedSecurity = True
					End If
				End With
				strConnStr = builder.ConnectionString
				Me.m_ConnSql = New System.Data.SqlClient.SqlConnection(strConnStr)
				Me.m_ConnSql.Open()
				BoolRet = True
			End If
		Catch ex As Exception
			System.Windows.MessageBox.Show(ex.Message, "Verbindungsfehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
		End Try

		Return BoolRet
	End Function

	''' <summary>
	''' Closes only the connection for the current DBType and drops the DataSet; DBTable, DBDataView
	''' and the adapters keep their references.
	''' </summary>
	Public Sub CloseDB()
		If (Me.m_DBType = DBTypes.AccessDB) Then
			Me.m_ConnOle.Close()
		ElseIf (Me.m_DBType = DBTypes.MySqlDB) Then
			Me.m_ConnMySql.Close()
		ElseIf (Me.m_DBType = DBTypes.SqlServerFile Or Me.m_DBType = DBTypes.SqlServerDB) Then
			Me.m_ConnSql.Close()
		End If
		Me.m_DBDataSet = Nothing
	End Sub

	''' <summary>
	''' Clears the previous dataset and view first. After a failure DBDataSet is empty and
	''' DBDataView is Nothing, while DBTable still points at the old table. True means no exception
	''' occurred: if the connection is not open, nothing is filled and DBTable is unchanged.
	''' </summary>
	Public Function LoadData(ByVal SQLstr As String, ByVal Tabelle As String) As Boolean
		Dim BoolRet As Boolean
		Dim taName As String = Tabelle

		Me.m_DBDataView = Nothing
		Me.m_DBDataSet = Nothing
		Me.m_DBDataSet = New System.Data.DataSet

		Try
			If (Me.m_DBType = DBTypes.AccessDB) Then
				If Me.m_ConnOle.State = ConnectionState.Open Then
					Me.m_DataAdapterOle = New System.Data.OleDb.OleDbDataAdapter(SQLstr, m_ConnOle)
					' AddWithKey brings the primary key into the table, which the command builders
					' in UpdateData need to generate UPDATE and DELETE statements. Example:
					' Tabelle "Dives" yields DBDataSet.Tables("Dives").
					Me.m_DataAdapterOle.MissingSchemaAction = MissingSchemaAction.AddWithKey
					Me.m_DataAdapterOle.Fill(Me.m_DBDataSet, taName)
					Me.m_DBDataView = New System.Data.DataView(Me.m_DBDataSet.Tables(taName))
					Me.m_DBTable = Me.m_DBDataSet.Tables(taName)

					' Only the Access branch prepares SELECT @@IDENTITY on the same connection and
					' hooks RowUpdated, so AutoIncValue follows inserts made through this adapter.
					cmdGetIdentity = New OleDb.OleDbCommand()
					cmdGetIdentity.CommandText = "SELECT @@IDENTITY"
					cmdGetIdentity.Connection = Me.m_ConnOle
					AddHandler Me.m_DataAdapterOle.RowUpdated, AddressOf HandleRowUpdated

				End If
			ElseIf (Me.m_DBType = DBTypes.MySqlDB) Then
				If Me.m_ConnMySql.State = ConnectionState.Open Then
					Me.m_DataAdapterMySql = New System.Data.Odbc.OdbcDataAdapter(SQLstr, Me.m_ConnMySql)
					Me.m_DataAdapterMySql.MissingSchemaAction = MissingSchemaAction.AddWithKey
					Me.m_DataAdapterMySql.Fill(Me.m_DBDataSet, taName)
					Me.m_DBDataView = New System.Data.DataView(Me.m_DBDataSet.Tables(taName))
					Me.m_DBTable = Me.m_DBDataSet.Tables(taName)
				End If
			ElseIf (Me.m_DBType = DBTypes.SqlServerFile Or Me.m_DBType = DBTypes.SqlServerDB) Then
				If Me.m_ConnSql.State = ConnectionState.Open Then
					Me.m_DataAdapterSql = New System.Data.SqlClient.SqlDataAdapter(SQLstr, Me.m_ConnSql)
					Me.m_DataAdapterSql.MissingSchemaAction = MissingSchemaAction.AddWithKey
					Me.m_DataAdapterSql.Fill(Me.m_DBDataSet, taName)
					Me.m_DBDataView = New System.Data.DataView(Me.m_DBDataSet.Tables(taName))
					Me.m_DBTable = Me.m_DBDataSet.Tables(taName)
				End If
			End If
			BoolRet = True
		Catch ex As Exception
			BoolRet = False
		End Try

		Return BoolRet
	End Function

	''' <summary>
	''' The command builder derives insert, update and delete commands from the adapter's select and
	''' quotes identifiers in brackets, so a column Dive Date becomes [Dive Date]. Errors are shown
	''' with the innermost exception's message, not rethrown. The overload is chosen by the
	''' adapter's declared type.
	''' </summary>
	Public Sub UpdateData(ByVal NewDataSet As System.Data.DataSet, ByVal Tabelle As String, ByVal AdapterOle As System.Data.OleDb.OleDbDataAdapter)
		Dim cb As New OleDb.OleDbCommandBuilder(AdapterOle)
		Try
			cb.QuotePrefix = "["
			cb.QuoteSuffix = "]"
			AdapterOle.Update(NewDataSet, Tabelle)
		Catch ex As Exception
			System.Windows.MessageBox.Show(ex.GetBaseException.Message)
		End Try
	End Sub
	''' <summary>
	''' Same flow as the OleDb overload, with an Odbc command builder and the same bracket quoting.
	''' </summary>
	Public Sub UpdateData(ByVal NewDataSet As System.Data.DataSet, ByVal Tabelle As String, ByVal AdapterMySql As System.Data.Odbc.OdbcDataAdapter)
		Dim cb As New Odbc.OdbcCommandBuilder(AdapterMySql)
		Try
			cb.QuotePrefix = "["
			cb.QuoteSuffix = "]"
			AdapterMySql.Update(NewDataSet, Tabelle)
		Catch ex As Exception
			System.Windows.MessageBox.Show(ex.GetBaseException.Message)
		End Try
	End Sub
	Public Sub UpdateData(ByVal NewDataSet As System.Data.DataSet, ByVal Tabelle As String, ByVal AdapterSql As System.Data.SqlClient.SqlDataAdapter)
		Dim cb As New SqlCommandBuilder(AdapterSql)
		Try
			cb.QuotePrefix = "["
			cb.QuoteSuffix = "]"
			AdapterSql.Update(NewDataSet, Tabelle)
		Catch ex As Exception
			System.Windows.MessageBox.Show(ex.GetBaseException.Message)
		End Try
	End Sub

	''' <summary>
	''' Returns ExecuteNonQuery's affected-row count, or -1 when execution throws. It returns 0 when
	''' the connection is not open, because intRet is never assigned. ExecuteNonQuery also reports
	''' -1 for statements other than INSERT, UPDATE and DELETE.
	''' </summary>
	Public Function SQLQuery(ByVal SQLstr As String) As Integer
		Dim intRet As Integer

		If (Me.m_DBType = DBTypes.AccessDB) Then
			If Me.m_ConnOle.State = ConnectionState.Open Then
				Me.m_CommandOle = New System.Data.OleDb.OleDbCommand(SQLstr, Me.m_ConnOle)
				Try
					intRet = m_CommandOle.ExecuteNonQuery()
				Catch
					intRet = -1
				End Try
			End If
		ElseIf (Me.m_DBType = DBTypes.MySqlDB) Then
			If Me.m_ConnMySql.State = ConnectionState.Open Then
				Me.m_CommandMySql = New System.Data.Odbc.OdbcCommand(SQLstr, Me.m_ConnMySql)
				Try
					intRet = Me.m_CommandMySql.ExecuteNonQuery()
				Catch
					intRet = -1
				End Try
			End If
		ElseIf (Me.m_DBType = DBTypes.SqlServerFile Or Me.m_DBType = DBTypes.SqlServerDB) Then
			If Me.m_ConnSql.State = ConnectionState.Open Then
				Me.m_CommandSql = New System.Data.SqlClient.SqlCommand(SQLstr, Me.m_ConnSql)
				Try
					intRet = Me.m_CommandSql.ExecuteNonQuery()
				Catch
					intRet = -1
				End Try
			End If
		End If

		Return intRet
	End Function

	Private m_AutoIncValue As Integer

	Private Sub HandleRowUpdated(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbRowUpdatedEventArgs)
		If e.Status = UpdateStatus.Continue AndAlso _
		   e.StatementType = StatementType.Insert Then
			m_AutoIncValue = Integer.Parse(CStr(cmdGetIdentity.ExecuteScalar()))
		End If
	End Sub
	''' <summary>
	''' Created by LoadData's Access branch; it is Nothing until then.
	''' </summary>
	Private cmdGetIdentity As OleDb.OleDbCommand
	''' <summary>
	''' Identity of the last row inserted through an Access adapter from LoadData; 0 before any
	''' insert.
	''' </summary>
	Public ReadOnly Property AutoIncValue() As Integer
		Get
			Return m_AutoIncValue
		End Get
	End Property

	''' <summary>
	''' Enumerates SQL Server instances visible on the local network into a table with ServerName,
	''' InstanceName, IsClustered and Version columns; the scan can take several seconds.
	''' </summary>
	Public Function GetSQLServers() As DataTable
		Dim dataSources As SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
		Return dataSources.GetDataSources
	End Function

	''' <summary>
	''' Needs m_ConnSql opened by OpenDB with a SqlServer type; returns one row per database the
	''' server lists.
	''' </summary>
	Public Function GetSQLDatabases() As DataTable
		Return Me.m_ConnSql.GetSchema("Databases")
	End Function

End Class

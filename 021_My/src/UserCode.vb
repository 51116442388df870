' Sets up the project at startup: the "data" source gets its Access connection string, then a
' settings flag decides whether the login form opens or the background form opens and "init" runs.
' Non-developer users lose one ribbon button.
Option Compare Text
Imports Foxtable

Module UserCode

	Sub BeforeConnectOuterDataSource(ByVal e As Foxtable.BeforeConnectOuterDataSourceEventArgs)
		If e.Name = "data" Then
			e.ConnectionString="Provider=Microsoft.Jet.OLEDB.4.0;Password=;Data Source=" + e.ProjectPath + "data\data.mdb;Persist Security Info=False;Jet OLEDB:Database password=YOUR_DB_PASSWORD"
		End If
	End Sub
	
	Sub AfterOpenProject()
		Dim sql As New SQLCommand
		sql.ConnectionName = "data"
		sql.CommandText = "select 列值 from {系统设置} where 列名='启用密码'"
	
		Dim usePassword As String = sql.ExecuteScalar()
		
		GlobalProperties.MainTable = GlobalProperties.Tables("支票")
		' A missing setting row yields Nothing, which compares unequal here, so startup proceeds
		' without a login.
		If usePassword = "是" Then
			GlobalProperties.Forms("登陆密码").Open(Integer.MaxValue, Integer.MaxValue)
			Exit Sub
		End If
		GlobalProperties.Forms("背景").Open(Integer.MaxValue, Integer.MaxValue)
		GlobalProperties.Functions.Execute("init")
	End Sub

	Sub LoadUserSetting()
		Dim CurrentType As Foxtable.UserTypeEnum = GlobalProperties.User.Type		
		If CurrentType <> Foxtable.UserTypeEnum.Developer Then
			 GlobalProperties.RibbonTabs("业务处理")("关于")("return").Visible = false
		End If
	End Sub
End Module

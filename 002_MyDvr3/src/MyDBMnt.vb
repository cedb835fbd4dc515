Public Class MyDBMnt
	Friend oCnx As MyDVR = Nothing
	Friend aDTdbs As DataTable = Nothing
	Friend aTblsDelIndex As String = ""

	Public Sub New(ByRef pCnx As MyDVR)
		oCnx = pCnx
	End Sub

	Public Sub aCtrlStd(ByVal pRegToCtrl() As String)
		aDTdbs = oCnx.LDT("SHOW DATABASES ")
		' The first column of SHOW DATABASES is renamed so that CtrlEDB can filter it by name.
		aDTdbs.Columns(0).ColumnName = "nndb"
		If Not pRegToCtrl Is Nothing Then
			CreateStd(pRegToCtrl)
		End If
	End Sub

	Public Sub aCtrlDatos(ByVal pDatosToCtrl() As String)
		If Not pDatosToCtrl Is Nothing Then
			InsertValues(pDatosToCtrl)
		End If
	End Sub

	Private Sub CreateStd(ByRef pTxtStd() As String)
		Dim strDet() As String = Nothing

		Dim vlista() As String = pTxtStd
		If vlista Is Nothing Then Exit Sub

		aTblsDelIndex = ""
		For Each Reg As String In vlista
			System.Threading.Thread.Sleep(20)
			If Reg.Trim = "" Then Continue For

			strDet = Reg.Split(";"c)
			Select Case Reg.Chars(0).ToString.ToUpper
				Case "D"
					If strDet.Length > 1 Then CtrlEDB(strDet(1))
				Case "F"
					If strDet.Length > 5 Then CtrlETblFld(Reg.Trim)
				Case "I"
					If strDet.Length > 4 Then CtrlETblIndx(Reg.Trim)
			End Select
		Next
	End Sub

	Private Sub CtrlEDB(ByVal pNameDB As String)
		' The lookup compares the name exactly as written in the record, but the statements below
		' use its lower-case form.
		Dim vPos() As DataRow = aDTdbs.Select("nndb = '" + pNameDB + "'")
		If vPos.Length = 0 Then
			oCnx.ESql("CREATE DATABASE IF NOT EXISTS " & pNameDB.ToLower & "")
			oCnx.ESql("ALTER DATABASE " & pNameDB.ToLower & " CHARACTER SET utf8 COLLATE utf8_bin")
		End If
		vPos = Nothing
	End Sub

	Private Sub CtrlETblFld(ByVal pLDB As String)
		Dim vRet() As String = pLDB.Split(";"c)
		' For example, "F;shop;items;price;int(11);0" gives database shop, table items, column
		' price, type int(11) and default 0.
		Dim aBD As String = vRet(1).Trim
		Dim aTBL As String = vRet(2).Trim
		Dim aFLD As String = vRet(3).Trim
		Dim aTYP As String = vRet(4).Trim
		Dim aDEF As String = vRet(5).Trim

		Dim aDts As DataTable = Nothing
		Dim aDtf As DataTable = Nothing

		Dim vPos() As DataRow = Nothing

		Dim aTiRe As Boolean = False
		Dim aDeRe As Boolean = False

		aDts = oCnx.LDT("SHOW FULL TABLES FROM " + aBD)
		aDts.Columns(0).ColumnName = "tbls"
		vPos = aDts.Select(" tbls = '" & aTBL.Trim & "'")
		If vPos.Length < 1 Then
			oCnx.aSql = "CREATE TABLE " & aBD & "." & aTBL & " ( " & aFLD & " " & aTYP & " NOT NULL DEFAULT '" & aDEF & "' COMMENT ' ' )  ENGINE=MyISAM DEFAULT CHARSET=utf8 "
			oCnx.ESql(oCnx.aSql)
		Else
			aDtf = oCnx.LDT("SHOW FULL COLUMNS FROM " & aBD & "." & aTBL & " ")
			aDtf.Columns(0).ColumnName = "flds"
			vPos = aDtf.Select(" flds = '" & aFLD.Trim & "'")
			If vPos.Length < 1 Then
				oCnx.aSql = "ALTER TABLE " & aBD & "." & aTBL & " ADD " & aFLD & " " & aTYP & " NOT NULL DEFAULT '" & aDEF & "' COMMENT ' '"
				oCnx.ESql(oCnx.aSql)
			Else
				' The type and default are compared with MySQL's reported values, ignoring case
				' and surrounding spaces. If either differs, the column is redefined with CHANGE.
				If aTYP.Trim.ToLower <> vPos(0).Item("type").ToString.Trim.ToLower Then aTiRe = True Else aTiRe = False
				If aDEF.Trim.ToLower <> vPos(0).Item("default").ToString.Trim.ToLower Then aDeRe = True Else aDeRe = False
				If aTiRe Or aDeRe Then
					oCnx.aSql = "ALTER TABLE " & aBD & "." & aTBL & " CHANGE " & aFLD & " " & aFLD & " " & aTYP & " NOT NULL DEFAULT '" & aDEF & "' COMMENT ' '"
					oCnx.ESql(oCnx.aSql)
				End If
			End If
		End If

		' This runs on every F record, even when nothing was altered.
		oCnx.aSql = "FLUSH TABLES " & aBD & "." & aTBL
		oCnx.ESql(oCnx.aSql)
	End Sub

	Private Sub CtrlETblIndx(ByVal pLDB As String)
		Dim vRet() As String = pLDB.Split(";"c)
		Dim aDBTbl As String = ""

		Dim aNBD As String = vRet(1).Trim
		Dim aTbl As String = vRet(2).Trim
		Dim aNom As String = vRet(3).Trim
		Dim aFld As String = vRet(4).Trim

		aDBTbl = aNBD & "." & aTbl

		' Any index with the same name is dropped first, so the ADD below always rebuilds the
		' index from the record's field list.
		DelIndexTbl(aDBTbl, aNom)
		If aNom.ToUpper = "PRIMARY" Then
			oCnx.aSql = "ALTER TABLE " & aNBD & "." & aTbl & " ADD PRIMARY KEY (" & aFld & ")"
		Else

			oCnx.aSql = "ALTER TABLE " & aNBD & "." & aTbl & " ADD INDEX " & aNom & " (" & aFld & ")"
		End If
		oCnx.ESql(oCnx.aSql)
	End Sub

	Private Sub DelIndexTbl(ByVal pDBTbl As String, ByVal pNameIndex As String)
		Dim aDts As DataTable = Nothing
		Dim vPos() As DataRow = Nothing
		aDts = oCnx.LDT("SHOW KEYS FROM " + pDBTbl + " ")
		' The third column of SHOW KEYS holds the index name.
		aDts.Columns(2).ColumnName = "nameindex"
		vPos = aDts.Select("nameindex = '" + pNameIndex + "'")
		If vPos.Length > 0 Then
			If pNameIndex.ToUpper = "PRIMARY" Then
				oCnx.aSql = "ALTER TABLE " + pDBTbl + " DROP PRIMARY KEY "
			Else
				oCnx.aSql = "ALTER TABLE " + pDBTbl + " DROP INDEX " & pNameIndex.ToLower()
			End If
			oCnx.ESql(oCnx.aSql)
		End If
	End Sub

	Private Sub InsertValues(ByVal pTxtDV() As String)
		Dim vlista() As String = pTxtDV
		Dim vdts() As String = Nothing

		If vlista Is Nothing Then Exit Sub

		For Each Reg As String In vlista
			If Reg.Trim = "" Then Continue For
			Reg &= "                                 "
			' Only the first character is tested. The rest of the line is trimmed and executed, so
			' "V INSERT ..." runs "INSERT ...".
			If Reg.Substring(0, 1).Trim.ToUpper = "V".ToUpper Then oCnx.ESql(Reg.Substring(1).Trim)
		Next
	End Sub

End Class

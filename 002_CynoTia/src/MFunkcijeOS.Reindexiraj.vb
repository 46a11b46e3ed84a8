Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Word = Microsoft.Office.Interop.Word
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.Math

Partial Module MFunkcijeOS

    ''' <summary>
    ''' Recreates the depreciation procedures and the function, then drops and rebuilds the indexes
    ''' of the asset tables. CREATE PROCEDURE and CREATE FUNCTION must each be the only statement in
    ''' their batch, so every existence check, drop and create is sent as its own command.
    ''' </summary>
    Public Sub Reindexiraj()
        ' iSt receives each existence count in turn and is overwritten by every check that assigns
        ' it, so its value only matters between that check and the If that follows it.
        Dim iSt As Integer

        ' Pretvorba stored procedure-jev
        Using _HDaBase = New HDABase("P", 120)
            ' All four definitions share this Try. The first failure shows its message and skips
            ' the remaining definitions, while the index section below still runs. If a drop
            ' succeeds and its create then fails, the object is left missing.
            Try

                ' The count is checked before the drop so a database without the procedure does
                ' not fail here. Type P is a T-SQL procedure and PC a CLR one.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spDTVrniSifrantRecords]') AND type in (N'P', N'PC')"
                ' The count read back through _Izvedi_Sql decides whether the drop runs. Object
                ' names are unique within a schema, so with the type filter the count is 0 or 1,
                ' and 0 leaves the database unchanged at this step.
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP PROCEDURE [dbo].[_spDTVrniSifrantRecords]"
                    ' CREATE PROCEDURE fails when a procedure of that name already exists, so this
                    ' drop has to run before the create below. Every DDL statement in this method,
                    ' drops and index builds included, is sent through _ExecuteStoredProcedure.
                    _HDaBase._ExecuteStoredProcedure()
                End If
                ' Only @sSql is executed through sp_executesql; the other three parameters are
                ' declared and never read. They have no defaults, so callers still have to pass
                ' all four. Statement text longer than 4000 characters does not fit the parameter.
                _HDaBase._sSQL = "CREATE PROCEDURE [dbo].[_spDTVrniSifrantRecords] @sSifrant " & _
                                 " nvarchar(30),@sPolja " & _
                                 " nvarchar(30),@sKeyVred " & _
                                 " nvarchar(30),@sSql " & _
                                 " nvarchar(4000)AS BEGIN " & _
                                 "DECLARE @sSqlTmp as NVARCHAR(4000) " & _
                                 "SET NOCOUNT ON; " & _
                                 "set @sSqlTmp=@ssql" & _
                                 " exec  " & _
                                 "sp_ExecuteSql @sSqlTmp" & _
                                 " End"
                ' @sSql is copied into @sSqlTmp, which has the same nvarchar(4000) type, so
                ' sp_executesql receives the text unchanged. No space is needed in
                ' "nvarchar(4000)AS" because the closing parenthesis already ends the type name.
                _HDaBase._ExecuteStoredProcedure()
                ' _cobjComm is set to Nothing after each create and before the next existence
                ' check is assigned to _sSQL.
                _HDaBase._cobjComm = Nothing

                ' OBJECT_ID returns null for a name that does not exist, which matches no row and
                ' gives a count of 0. The type filter stops a table or view with this name from
                ' leading to DROP PROCEDURE.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spDTVrniRecords]') AND type in (N'P', N'PC')"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP PROCEDURE [dbo].[_spDTVrniRecords]"
                    ' The drop runs only after a count above 0, so a first run on a database
                    ' without _spDTVrniRecords goes straight to the create.
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' Single-parameter form of _spDTVrniSifrantRecords. SET NOCOUNT ON keeps row-count
                ' messages out of what the client receives.
                _HDaBase._sSQL = "CREATE PROCEDURE [dbo].[_spDTVrniRecords] @sSql as " & _
                                 "nvarchar(4000)" & _
                                 " AS BEGIN " & _
                                 "SET NOCOUNT ON; " & _
                                 "exec  " & _
                                 "sp_ExecuteSql @ssql " & _
                                 "End "

                ' The statement in @sSql runs in the inner scope of sp_executesql. Its result sets
                ' reach the caller of _spDTVrniRecords, but it cannot see the caller's variables,
                ' and a temporary table it creates is dropped when that scope ends.
                _HDaBase._ExecuteStoredProcedure()
                _HDaBase._cobjComm = Nothing

                ' FN is a scalar function, which matches the RETURNS decimal(18,2) definition
                ' below.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_ObrAmortODDOMesec]') AND type in (N'F', N'FN')"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    ' The drop has to match the object kind, so the function is removed with DROP
                    ' FUNCTION. DROP PROCEDURE raises an error when the name belongs to a
                    ' function.
                    _HDaBase._sSQL = "DROP FUNCTION [dbo].[_ObrAmortODDOMesec]"
                    ' In the function text below, @nabavna starts at @nabvrednost. For each month
                    ' it takes the nabavna of the latest 'S' entry of @leto dated in an earlier
                    ' month. When no such entry exists, top(1) assigns nothing, and isnull keeps
                    ' the previous value when that entry's nabavna is null. @popnabavna is reused
                    ' as the running total of what has been depreciated so far.
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' _ObrAmortODDOMesec returns one asset's depreciation for months @mesecod to
                ' @mesecdo of @leto. It walks every month from 1 to @mesecdo, because @popnabavna
                ' has to accumulate through the months before @mesecod even though only the
                ' requested range is added to the result.
                _HDaBase._sSQL = "CREATE FUNCTION [dbo].[_ObrAmortODDOMesec] (@SifraOS nvarchar(20),@dataktiv date,@nabvrednost decimal(18,9),@popnabavna decimal(18,9),@stopnja decimal(18,9),@leto int,@mesecod int,@mesecdo int) RETURNS decimal(18,2) " & _
                                 "AS BEGIN " & _
                                 "DECLARE @ResultVar decimal(18,2), " & _
                                 "       @datizloceno as date," & vbTab & _
                                 "       @datvrnjeno as date, " & _
                                 "       @izloceno as int, " & _
                                 "       @odpisano as int, " & _
                                 "       @nabavna as decimal(18,9), " & _
                                 "       @NiAmort as int, " & _
                                 "       @stevec as integer" & _
                                 " set @ResultVar=0" & _
                                 " begin set @stevec=1 set @nabavna= @nabvrednost" & _
                                 " while @stevec<=@mesecdo begin select top(1) @datizloceno=datspremembe from Zgodovinaos where tip='I' and sifraos=@sifraos and DatSpremembe<cast(@leto as nvarchar(4)) + right('00'+CAST(@STEVEC as nvarchar(2)),2)+'01' order by DatSpremembe desc" & _
                                 " select top(1) @datvrnjeno=datspremembe from Zgodovinaos where tip='V' and sifraos=@sifraos and DatSpremembe>@datizloceno order by DatSpremembe" & _
                                 " select @izloceno= case when @leto*100+@STEVEC between isnull(year(@datizloceno),@leto)*100 +isnull(month(@datizloceno),@STEVEC)+1 and isnull(year(@datvrnjeno),@leto)*100 +isnull(month(@datvrnjeno),@STEVEC+1) then 0 else 1 end" & _
                                 " select top(1) @nabavna=isnull(nabavna,@nabavna) from ZgodovinaOS where sifraos=@sifraos and year(datspremembe)=@leto and tip = 'S' and MONTH(datspremembe)<@STEVEC order by DATspremembe desc " & _
                                 "set @odpisano=(select case when (select count(*) from zgodovinaos where SifraOS=@sifraos and TIP='O' and DatSpremembe<cast(@leto as nvarchar(4)) + right('00'+CAST(@STEVEC as nvarchar(2)),2)+'01')>0 then 0 else 1 end)" & _
                                 " if YEAR(@dataktiv)=@leto and @stevec<=MONTH(@dataktiv)  set @NiAmort =0" & _
                                 " Else  set @NiAmort =1" & _
                                 " if @popnabavna+round((@stopnja/1200) * @izloceno*@nabavna*@odpisano*@NiAmort,2) <@nabavna begin " & _
                                 " if @stevec >=@mesecod and @stevec<= @mesecdo set @ResultVar =@ResultVar+round(isnull((@stopnja/1200) * @izloceno*@nabavna*@odpisano*@NiAmort,0),2)" & _
                                 " set @popnabavna=@popnabavna+round(isnull((@stopnja/1200) * @izloceno*@nabavna*@odpisano*@NiAmort,0),2) End" & _
                                 " Else begin if @stevec >=@mesecod and @stevec<= @mesecdo" & _
                                 " set @ResultVar =@resultvar+isnull(@nabavna-@popnabavna,0)" & _
                                 " set @popnabavna=@nabavna" & _
                                 " End set @stevec=@stevec+1 End End" & _
                                 " RETURN @ResultVar End"
                ' Each month is tested against a key built from @leto and @stevec: for 2023 and
                ' month 5 it is '20230501', so only entries dated before the first of that month
                ' count. @izloceno is 0 from the month after the latest 'I' entry through the
                ' month of the next 'V' entry. With 'I' on 2023-02-10 and 'V' on 2023-07-05,
                ' months 3 to 7 get 0 and months 2 and 8 get 1. With no 'I', the lower bound
                ' becomes the current month plus one and the test gives 1.
                _HDaBase._ExecuteStoredProcedure()
                ' In the function just created, @odpisano turns 0 once any 'O' entry exists before
                ' the month. @NiAmort is 0 for months up to and including the activation month
                ' when @dataktiv falls in @leto. Any zero factor makes that month add 0. With
                ' @stopnja 20 and @nabavna 1200 a month adds 20.00; at @popnabavna 1190 it adds
                ' only the remaining 10 and sets @popnabavna to 1200, after which months add 0.
                ' When @mesecod is above @mesecdo, no month is in range and the result is 0.
                _HDaBase._cobjComm = Nothing

                ' The procedure's inserts give no column list. They depend on ObracunOS having
                ' exactly twelve columns in the order sifraos, grupaos, strmes, nahajalisce,
                ' konto, amskupina, amstopnja, leto, mesec, amort, amort_oslab, amort_okrep, which
                ' are the columns its update names.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spObracunAM]') AND type in (N'P', N'PC')"
                ' In the procedure text, @Aktivno is 1 when the asset was activated in an earlier
                ' year, earlier in @Leto than the month being written, or in that very month when
                ' the rate is 1200. @Aktivno and @Faktor both multiply the rate amount, so a month
                ' with either at 0 gets a rate amount of 0, although the capped branch can still
                ' record a remainder.
                iSt = _HDaBase._Izvedi_Sql
                ' @Izloceno comes from the latest 'I' or 'V' entry dated before @Leto. A latest
                ' 'I' gives 1, which sets @Faktor to 0 for every entry of the year except a 'V'
                ' entry, because 'V' clears @Izloceno first. A null @dataktiv also sets @Faktor to
                ' 0.
                If iSt > 0 Then
                    ' Entries of one asset are processed in date order, and each rewrites the
                    ' months after its own month. Where several entries of one year overlap, the
                    ' last one decides those months. On each pass a 'Z' row deletes the asset's
                    ' rows from the current month onward, so the existence check that follows
                    ' inserts; other types update existing month rows in place.
                    _HDaBase._sSQL = "DROP procedure [dbo].[_spObracunAM]"
                    ' Each cursor row recomputes months @zacetek to 12, since @Konec 13 is
                    ' exclusive. 'Z' reloads all three bases with their accumulated values, and
                    ' 'S' replaces only the main base. 'L' and 'P' load the oslab and okrep bases
                    ' from the row's nabavna and popnabavna. 'I' and 'O' set @Faktor to 0, and 'V'
                    ' sets it to 1. A row of any other type writes nothing, because @zacetek is
                    ' still 13 from the previous loop, or null on the first row.
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' _spObracunAM rewrites the monthly ObracunOS rows of every asset that has a
                ' ZgodovinaOS entry dated in @Leto. Assets without such an entry keep their
                ' existing rows.
                _HDaBase._sSQL = "CREATE PROCEDURE [dbo].[_spObracunAM]  @Leto int  AS  " & vbCrLf & _
                                 "BEGIN  " & vbCrLf & _
                                 "	declare @tip nvarchar(1),@SifraOS nvarchar(20),@datspremembe date, @strmes nvarchar(8),@konto nvarchar(8),@grupaos nvarchar(8), @stopnja decimal(18,9),@amskupina nvarchar(8), @nahajalisce nvarchar(8)," & vbCrLf & _
                                 "        @nabavna decimal(18,9),@popnabavna decimal(18,9),@nabavnaoslab decimal(18,9),@popnabavnaoslab decimal(18,9),@nabavnaokrep decimal(18,9), @popnabavnaokrep decimal(18,9),@Znabavna decimal(18,9)," & vbCrLf & _
                                 "        @Zpopnabavna decimal(18,9), @Znabavnaoslab decimal(18,9), @Zpopnabavnaoslab decimal(18,9),  @Znabavnaokrep decimal(18,9), @Zpopnabavnaokrep decimal(18,9), @Faktor integer, @Zacetek integer, " & vbCrLf & _
                                 "        @Konec integer, @Aktivno integer,@popravek decimal(18,9), @amort decimal(18,9), @popravekoslab decimal(18,9), @amortoslab decimal(18,9),@popravekokrep decimal(18,9), @amortokrep decimal(18,9)," & vbCrLf & _
                                 "        @Izloceno integer, @dataktiv Date, 	@OstVredOs decimal(18,9)" & vbCrLf & vbCrLf & _
                                 "	Declare ZgodovinaosRS cursor For  " & vbCrLf & _
                                 "		Select z.sifraos,z.tip,z.datspremembe,z.strmes,z.konto,z.grupaos,z.stopnja,z.amskupina,z.nahajalisce,z.nabavna,z.popnabavna," & vbCrLf & _
                                 "		r.dataktiv,z.nabavnaoslab,z.popnabavnaoslab,z.nabavnaokrep,z.popnabavnaokrep," & vbCrLf & _
                                 "		r.OstVredOS" & vbCrLf & _
                                 "		from zgodovinaos z,registeros r where z.sifraos=r.sifraos And  year(z.datspremembe)=@Leto order by z.sifraos,z.datspremembe  " & vbCrLf & _
                                 "		" & vbCrLf & _
                                 "	open ZgodovinaosRS  " & vbCrLf & _
                                 "	" & vbCrLf & _
                                 "	fetch next from zgodovinaosRS  into @sifraos,@tip,@datspremembe,@strmes,@konto,@grupaos,@stopnja,@amskupina,@nahajalisce,@nabavna,@popnabavna,@dataktiv,@nabavnaoslab,@popnabavnaoslab,@nabavnaokrep,@popnabavnaokrep,@OstVredOs" & vbCrLf & _
                                 "	" & vbCrLf & _
                                 "	while @@fetch_status=0  " & vbCrLf & _
                                 "	begin  " & vbCrLf & _
                                 "	" & vbCrLf & _
                                 "		set @Izloceno=0  " & vbCrLf & _
                                 "		" & vbCrLf & _
                                 "		select top(1) @Izloceno=case when tip='I' then 1 else 0 end from zgodovinaos where tip in ('I','V') and sifraos=@sifraos and year(datspremembe)<@Leto order by datspremembe desc  " & vbCrLf & _
                                 "		" & vbCrLf & _
                                 "		if @tip='Z'  " & vbCrLf & _
                                 "		" & vbCrLf & _
                                 "			begin   " & vbCrLf & _
                                 "				set @znabavna=@nabavna  " & vbCrLf & _
                                 "				set @zpopnabavna=@popnabavna  " & vbCrLf & _
                                 "				set @znabavnaoslab=@nabavnaoslab  " & vbCrLf & _
                                 "				set @zpopnabavnaoslab=@popnabavnaoslab  " & vbCrLf & _
                                 "				set @znabavnaokrep=@nabavnaokrep  " & vbCrLf & _
                                 "				set @zpopnabavnaokrep=@popnabavnaokrep  " & vbCrLf & _
                                 "				set @Faktor=1  " & vbCrLf & _
                                 "				" & vbCrLf & _
                                 "				if day(@datspremembe)=1 and month(@datspremembe)=1  " & vbCrLf & _
                                 "					set @zacetek=1  " & vbCrLf & _
                                 "				else  " & vbCrLf & _
                                 "					set @zacetek=month(@datspremembe)+1 " & vbCrLf & _
                                 "					 " & vbCrLf & _
                                 "				if @stopnja>=100 " & vbCrLf & _
                                 "					begin " & vbCrLf & _
                                 "						set @stopnja=1200 " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe) " & vbCrLf & _
                                 "					end  " & vbCrLf & _
                                 "					set @Konec =13  " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "			end" & vbCrLf & _
                                 "			if @tip='S'  " & vbCrLf & _
                                 "				begin   " & vbCrLf & _
                                 "					set @znabavna=@nabavna  " & vbCrLf & _
                                 "					set @Faktor=1  " & vbCrLf & _
                                 "					set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "					set @Konec =13  " & vbCrLf & _
                                 "				end  " & vbCrLf & _
                                 "				if @tip='L'  " & vbCrLf & _
                                 "					begin   " & vbCrLf & _
                                 "						set @znabavnaoslab=@nabavna  " & vbCrLf & _
                                 "						set @zpopnabavnaoslab=@popnabavna  " & vbCrLf & _
                                 "						set @Faktor=1  " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "						set @Konec =13  " & vbCrLf & _
                                 "					end  " & vbCrLf & _
                                 "				if @tip='P'  " & vbCrLf & _
                                 "					begin   " & vbCrLf & _
                                 "						set @znabavnaokrep=@nabavna  " & vbCrLf & _
                                 "						set @zpopnabavnaokrep=@popnabavna  " & vbCrLf & _
                                 "						set @Faktor=1  " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "						set @Konec =13  " & vbCrLf & _
                                 "					end  " & vbCrLf & _
                                 "				if @tip='I'  " & vbCrLf & _
                                 "					begin  " & vbCrLf & _
                                 "						set @Faktor=0  " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "						set @Konec =13  " & vbCrLf & _
                                 "					end  " & vbCrLf & _
                                 "				if @tip='V'  " & vbCrLf & _
                                 "					begin  " & vbCrLf & _
                                 "						set @Faktor=1  " & vbCrLf & _
                                 "						set @Izloceno=0  " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "						set @Konec =13  " & vbCrLf & _
                                 "					end   " & vbCrLf & _
                                 "				if @tip='O'  " & vbCrLf & _
                                 "					begin  " & vbCrLf & _
                                 "						set @Faktor=0  " & vbCrLf & _
                                 "						set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
                                 "						set @Konec =13  " & vbCrLf & _
                                 "					end  " & vbCrLf & _
                                 "				" & vbCrLf & _
                                 "				if isnull(@dataktiv,'')= '' or @Izloceno=1 " & vbCrLf & _
                                 "					set @Faktor=0  " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "				if @zacetek>1 and @tip='Z'  " & vbCrLf & _
                                 "						begin  " & vbCrLf & _
                                 "							delete from ObracunOS where SifraOS=@SifraOS  And Leto=@Leto  And mesec=@zacetek-1  " & vbCrLf & _
                                 "							insert into ObracunOS values(@Sifraos,@grupaos,@strmes,@nahajalisce,@konto,@amskupina,@stopnja,@Leto ,@zacetek-1,0,0,0)  " & vbCrLf & _
                                 "						end  " & vbCrLf & vbCrLf & vbCrLf & _
                                 "		while @zacetek < @Konec   " & vbCrLf & _
                                 "			begin  " & vbCrLf & _
                                 "			" & vbCrLf & _
                                 "			if isnull(@dataktiv,'')<> ''  " & vbCrLf & _
                                 "			" & vbCrLf & _
                                 "				if year(@dataktiv) < @Leto or (year(@dataktiv)= @Leto and month(@dataktiv)<@zacetek) or (year(@dataktiv)= @Leto and month(@dataktiv)=@zacetek and @stopnja=1200) " & vbCrLf & _
                                 "					set @Aktivno=1 " & vbCrLf & _
                                 "				else " & vbCrLf & _
                                 "					set @Aktivno=0  " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "				select @popravek=isnull(SUM(amort),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
                                 "				select @popravekoslab=isnull(SUM(amort_oslab),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
                                 "				select @popravekokrep=isnull(SUM(amort_okrep),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
                                 "										" & vbCrLf & _
                                 "				if @tip='Z' " & vbCrLf & _
                                 "					delete from ObracunOS where SifraOS=@SifraOS  And Leto=@Leto  And Mesec>=@zacetek  " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "				if ABS(@OstVredOs+@popravek+@zpopnabavna+round(isnull(@znabavna * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavna)  " & vbCrLf & _
                                 "					set @amort=round(isnull(@znabavna * @stopnja/1200 * @Faktor * @Aktivno,0),2)   " & vbCrLf & _
                                 "				else  " & vbCrLf & _
                                 "					set @amort=isnull(@znabavna-@popravek-@OstVredOs-@zpopnabavna,0)  " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "--print 'mesec amort nabavna popravek zpopnabavna znabavna ostvred znabavna-ostvred'					" & vbCrLf & _
                                 "--print @zacetek print @amort print @nabavna print @popravek print @zpopnabavna print @znabavna print @OstVredOs print @znabavna-@OstVredOs" & vbCrLf & _
                                 "--print @popravek+@zpopnabavna+round(isnull(@znabavna * @stopnja/1200 * @Faktor*@Aktivno,0),2)" & vbCrLf & _
                                 "				" & vbCrLf & _
                                 "				if ABS(@popravekoslab+@zpopnabavnaoslab+round(isnull(@znabavnaoslab * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavnaoslab)  " & vbCrLf & _
                                 "					set @amortoslab=round(isnull(@znabavnaoslab * @stopnja/1200 * @Faktor*@Aktivno,0),2)   " & vbCrLf & _
                                 "				else  " & vbCrLf & _
                                 "					set @amortoslab=isnull(@znabavnaoslab-@popravekoslab-@zpopnabavnaoslab,0)  " & vbCrLf & vbCrLf & _
                                 "				if ABS(@popravekokrep+@zpopnabavnaokrep+round(isnull(@znabavnaokrep * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavnaokrep)  " & vbCrLf & _
                                 "					set @amortokrep=round(isnull(@znabavnaokrep * @stopnja/1200 * @Faktor*@Aktivno,0),2)   " & vbCrLf & _
                                 "				else  " & vbCrLf & _
                                 "					set @amortokrep=isnull(@znabavnaokrep-@popravekokrep-@zpopnabavnaokrep,0) " & vbCrLf & _
                                 "					" & vbCrLf & _
                                 "				if exists(select * from obracunos where sifraos=@Sifraos and leto=@Leto and mesec=@Zacetek)  " & vbCrLf & _
                                 "					update ObracunOS set sifraos=@Sifraos,grupaos=@grupaos,strmes=@strmes,nahajalisce=@nahajalisce,konto=@konto,amskupina=@amskupina,amstopnja=@stopnja,leto=@Leto ,mesec=@Zacetek,amort=@amort,amort_oslab=@amortoslab,amort_okrep=@amortokrep where sifraos=@Sifraos and leto=@Leto and mesec=@Zacetek " & vbCrLf & _
                                 "				else  " & vbCrLf & _
                                 "					insert into ObracunOS values(@Sifraos,@grupaos,@strmes,@nahajalisce,@konto,@amskupina,@stopnja,@Leto ,@Zacetek,@amort,@amortoslab,@amortokrep)  " & vbCrLf & vbCrLf & _
                                 "				set @Zacetek=@Zacetek+1  " & vbCrLf & _
                                 "			end  " & vbCrLf & _
                                 "			fetch next from zgodovinaosRS  into @sifraos,@tip,@datspremembe,@strmes,@konto,@grupaos,@stopnja,@amskupina,@nahajalisce,@nabavna,@popnabavna,@dataktiv,@nabavnaoslab,@popnabavnaoslab,@nabavnaokrep,@popnabavnaokrep,@OstVredOs" & vbCrLf & _
                                 "		end  " & vbCrLf & _
                                 "		close zgodovinaosRS  " & vbCrLf & _
                                 "		deallocate zgodovinaosrs  " & vbCrLf & _
                                 "	END "
                ' Take a 'Z' entry dated 2023-06-10 with @stopnja 25, @znabavna 2400, and
                ' @OstVredOs and @zpopnabavna at 0. It gives @zacetek 7, a zero row for month 6,
                ' and 2400*25/1200 = 50.00 for each of months 7 to 12. With @stopnja 100 or more,
                ' the rate becomes 1200 and @zacetek stays 6, so the zero row goes to month 5. An
                ' active month 6 then takes the whole 2400 through the capped branch, leaving 0
                ' for later months. A 'Z' dated 1 January starts at month 1 and writes no zero
                ' row.
                _HDaBase._ExecuteStoredProcedure()
                ' @popravek is summed again from ObracunOS before each month, so it includes rows
                ' this loop has just written. The rate amount is used while @OstVredOs, @popravek,
                ' @zpopnabavna and that amount stay below @znabavna in absolute value; otherwise
                ' the month gets the remainder. With @znabavna 1000, @stopnja 20 and @popravek
                ' 990, the rate amount 16.67 would reach 1006.67, so the month gets 10. Only the
                ' main amount counts @OstVredOs; the oslab and okrep amounts use their own sums.
                _HDaBase._cobjComm = Nothing

                _HDaBase._sSQL = "SELECT count(*) FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[_spObracunAMzaSifro]') AND type in (N'P', N'PC')"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP procedure [dbo].[_spObracunAMzaSifro]"
                    ' When the asset has no ZgodovinaOS entry dated in @Leto, the cursor is empty
                    ' and the procedure writes nothing. _spObracunAM behaves the same way for a
                    ' year with no entries.
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' Same calculation as _spObracunAM, restricted to one @SifraOS, so any change to
                ' the logic has to be made in both texts. The cursor does not return sifraos, so
                ' @SifraOS keeps the parameter value for every row.
                _HDaBase._sSQL = "CREATE PROCEDURE [dbo].[_spObracunAMzaSifro]  @SifraOS nvarchar(20),  @Leto int  AS  " & vbCrLf & _
        "                                BEGIN  " & vbCrLf & _
        "	                                declare @tip nvarchar(1),  " & vbCrLf & _
        "	                                @datspremembe date,   " & vbCrLf & _
        "	                                @strmes nvarchar(8)," & vbCrLf & _
        "	                                @konto nvarchar(8)," & vbCrLf & _
        "	                                @grupaos nvarchar(8)," & vbCrLf & _
        "	                                @stopnja decimal(18,9), " & vbCrLf & _
        "	                                @amskupina nvarchar(8), " & vbCrLf & _
        "	                                @nahajalisce nvarchar(8), " & vbCrLf & _
        "	                                @nabavna decimal(18,9), " & vbCrLf & _
        "	                                @popnabavna decimal(18,9), " & vbCrLf & _
        "	                                @nabavnaoslab decimal(18,9), " & vbCrLf & _
        "	                                @popnabavnaoslab decimal(18,9), " & vbCrLf & _
        "	                                @nabavnaokrep decimal(18,9), " & vbCrLf & _
        "	                                @popnabavnaokrep decimal(18,9), " & vbCrLf & _
        "	                                @Znabavna decimal(18,9)," & vbCrLf & _
        "	                                @Zpopnabavna decimal(18,9)," & vbCrLf & _
        "	                                @Znabavnaoslab decimal(18,9)," & vbCrLf & _
        "	                                @Zpopnabavnaoslab decimal(18,9)," & vbCrLf & _
        "	                                @Znabavnaokrep decimal(18,9), " & vbCrLf & _
        "	                                @Zpopnabavnaokrep decimal(18,9)," & vbCrLf & _
        "	                                @Faktor integer," & vbCrLf & _
        "	                                @Zacetek integer, " & vbCrLf & _
        "	                                @Konec integer, " & vbCrLf & _
        "	                                @Aktivno integer, " & vbCrLf & _
        "	                                @popravek decimal(18,9), " & vbCrLf & _
        "	                                @amort decimal(18,9)," & vbCrLf & _
        "	                                @popravekoslab decimal(18,9)," & vbCrLf & _
        "	                                @amortoslab decimal(18,9), " & vbCrLf & _
        "	                                @popravekokrep decimal(18,9), " & vbCrLf & _
        "	                                @amortokrep decimal(18,9)," & vbCrLf & _
        "	                                @Izloceno integer," & vbCrLf & _
        "	                                @dataktiv Date," & vbCrLf & _
        "	                                @OstVredOs decimal(18,9)" & vbCrLf & _
        "	" & vbCrLf & _
        "	                                declare ZgodovinaosRS cursor for  select z.tip," & vbCrLf & _
        "	                                z.datspremembe," & vbCrLf & _
        "	                                z.strmes," & vbCrLf & _
        "	                                z.konto," & vbCrLf & _
        "	                                z.grupaos," & vbCrLf & _
        "	                                z.stopnja," & vbCrLf & _
        "	                                z.amskupina," & vbCrLf & _
        "	                                z.nahajalisce," & vbCrLf & _
        "	                                z.nabavna," & vbCrLf & _
        "	                                z.popnabavna," & vbCrLf & _
        "	                                r.dataktiv," & vbCrLf & _
        "	                                z.nabavnaoslab," & vbCrLf & _
        "	                                z.popnabavnaoslab," & vbCrLf & _
        "	                                z.nabavnaokrep," & vbCrLf & _
        "	                                z.popnabavnaokrep,r.OstVredOS from zgodovinaos z,registeros r " & vbCrLf & _
        "	                                where z.sifraos=r.sifraos and z.sifraos=@Sifraos and  year(z.datspremembe)=@Leto order by z.sifraos,z.datspremembe  " & vbCrLf & _
        "	" & vbCrLf & _
        "	                                open ZgodovinaosRS  " & vbCrLf & _
        "	                                fetch next from zgodovinaosRS  into @tip," & vbCrLf & _
        "	                                @datspremembe," & vbCrLf & _
        "	                                @strmes," & vbCrLf & _
        "	                                @konto," & vbCrLf & _
        "	                                @grupaos," & vbCrLf & _
        "	                                @stopnja," & vbCrLf & _
        "	                                @amskupina," & vbCrLf & _
        "	                                @nahajalisce," & vbCrLf & _
        "	                                @nabavna," & vbCrLf & _
        "	                                @popnabavna," & vbCrLf & _
        "	                                @dataktiv," & vbCrLf & _
        "	                                @nabavnaoslab," & vbCrLf & _
        "	                                @popnabavnaoslab," & vbCrLf & _
        "	                                @nabavnaokrep," & vbCrLf & _
        "	                                @popnabavnaokrep," & vbCrLf & _
        "	                                @OstVredOs" & vbCrLf & vbCrLf & _
        "	                                while @@fetch_status=0  " & vbCrLf & _
        "		                                begin  " & vbCrLf & _
        "			                                set @Izloceno=0  " & vbCrLf & _
        "			                                select top(1) @Izloceno=case when tip='I' then 1 else 0 end from zgodovinaos where tip in ('I','V') and sifraos=@sifraos and year(datspremembe)<@Leto order by datspremembe desc  " & vbCrLf & _
        "			                                if @tip='Z'  " & vbCrLf & _
        "				                                begin   " & vbCrLf & _
        "					                                set @znabavna=@nabavna  " & vbCrLf & _
        "					                                set @zpopnabavna=@popnabavna  " & vbCrLf & _
        "					                                set @znabavnaoslab=@nabavnaoslab  " & vbCrLf & _
        "					                                set @zpopnabavnaoslab=@popnabavnaoslab  " & vbCrLf & _
        "					                                set @znabavnaokrep=@nabavnaokrep  " & vbCrLf & _
        "					                                set @zpopnabavnaokrep=@popnabavnaokrep  " & vbCrLf & _
        "					                                set @Faktor=1  " & vbCrLf & _
        "					                                if day(@datspremembe)=1 and month(@datspremembe)=1  " & vbCrLf & _
        "						                                set @zacetek=1  " & vbCrLf & _
        "					                                else  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						" & vbCrLf & _
        "					                                if @stopnja>=100 " & vbCrLf & _
        "						                                begin " & vbCrLf & _
        "							                                set @stopnja=1200 " & vbCrLf & _
        "							                                set @zacetek=month(@datspremembe) " & vbCrLf & _
        "						                                end  " & vbCrLf & _
        "						" & vbCrLf & _
        "						                                set @Konec =13  " & vbCrLf & _
        "				                                end  " & vbCrLf & _
        "				                                if @tip='S'  " & vbCrLf & _
        "					                                begin   " & vbCrLf & _
        "						                                set @znabavna=@nabavna  " & vbCrLf & _
        "						                                set @Faktor=1  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						                                set @Konec =13 " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                if @tip='L'  " & vbCrLf & _
        "					                                begin   " & vbCrLf & _
        "						                                set @znabavnaoslab=@nabavna  " & vbCrLf & _
        "						                                set @zpopnabavnaoslab=@popnabavna  " & vbCrLf & _
        "						                                set @Faktor=1  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						                                set @Konec =13  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                if @tip='P'  " & vbCrLf & _
        "					                                begin   " & vbCrLf & _
        "						                                set @znabavnaokrep=@nabavna  " & vbCrLf & _
        "						                                set @zpopnabavnaokrep=@popnabavna  " & vbCrLf & _
        "						                                set @Faktor=1  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						                                set @Konec =13  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                if @tip='I'  " & vbCrLf & _
        "					                                begin  " & vbCrLf & _
        "						                                set @Faktor=0  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						                                set @Konec =13  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                if @tip='V'  " & vbCrLf & _
        "					                                begin  " & vbCrLf & _
        "						                                set @Faktor=1  " & vbCrLf & _
        "						                                set @Izloceno=0  " & vbCrLf & _
        "						                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "						                                set @Konec =13  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                if @tip='O'  " & vbCrLf & _
        "					                                begin  " & vbCrLf & _
        "					                                set @Faktor=0  " & vbCrLf & _
        "					                                set @zacetek=month(@datspremembe)+1  " & vbCrLf & _
        "					                                set @Konec =13  " & vbCrLf & _
        "					                                end " & vbCrLf & _
        "				                                if isnull(@dataktiv,'')= '' or @Izloceno=1 " & vbCrLf & _
        "					                                set @Faktor=0  " & vbCrLf & _
        "				                                if @zacetek>1 and @tip='Z'  " & vbCrLf & _
        "					                                begin  " & vbCrLf & _
        "						                                delete from ObracunOS where SifraOS=@SifraOS  And Leto=@Leto  And Mesec=@zacetek-1  " & vbCrLf & _
        "						                                insert into ObracunOS values(@Sifraos,@grupaos,@strmes,@nahajalisce,@konto,@amskupina,@stopnja,@Leto ,@zacetek-1,0,0,0)  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "				                                while @zacetek < @Konec  " & vbCrLf & _
        "				" & vbCrLf & _
        "					                                begin  " & vbCrLf & vbCrLf & _
        "						                                if isnull(@dataktiv,'')<> ''  " & vbCrLf & vbCrLf & _
        "							                                if year(@dataktiv) < @Leto or (year(@dataktiv)= @Leto and month(@dataktiv)<@zacetek) or (year(@dataktiv)= @Leto and month(@dataktiv)=@zacetek and @stopnja=1200) " & vbCrLf & _
        "								                                set @Aktivno=1 " & vbCrLf & _
        "							                                else " & vbCrLf & _
        "								                                set @Aktivno=0  " & vbCrLf & _
        "							" & vbCrLf & _
        "						                                select @popravek=isnull(SUM(amort),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
        "						                                select @popravekoslab=isnull(SUM(amort_oslab),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
        "						                                select @popravekokrep=isnull(SUM(amort_okrep),0) from ObracunOS  where SifraOS=@SifraOS  And Leto=@Leto  And Mesec<@zacetek  " & vbCrLf & _
        "						" & vbCrLf & _
        "						                                if @tip='Z' " & vbCrLf & _
        "							                                delete from ObracunOS where SifraOS=@SifraOS  And Leto=@Leto  And Mesec>=@zacetek  " & vbCrLf & vbCrLf & _
        "						                                if ABS(@OstVredOs+@popravek+@zpopnabavna+round(isnull(@znabavna * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavna)  " & vbCrLf & _
        "							                                set @amort=round(isnull(@znabavna * @stopnja/1200 * @Faktor*@Aktivno,0),2)   " & vbCrLf & _
        "						                                else  " & vbCrLf & _
        "							                                set @amort=isnull(@znabavna-@popravek-@OstVredOs-@zpopnabavna,0)  " & vbCrLf & _
        "						" & vbCrLf & _
        "						                                if ABS(@popravekoslab+@zpopnabavnaoslab+round(isnull(@znabavnaoslab * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavnaoslab)  " & vbCrLf & _
        "							                                set @amortoslab=round(isnull(@znabavnaoslab * @stopnja/1200 * @Faktor*@Aktivno,0),2)   " & vbCrLf & _
        "						                                else  " & vbCrLf & _
        "							                                set @amortoslab=isnull(@znabavnaoslab-@popravekoslab-@zpopnabavnaoslab,0)  " & vbCrLf & _
        "							" & vbCrLf & _
        "						                                if ABS(@popravekokrep+@zpopnabavnaokrep+round(isnull(@znabavnaokrep * @stopnja/1200 * @Faktor*@Aktivno,0),2)) < ABS(@znabavnaokrep)  " & vbCrLf & _
        "							                                set @amortokrep=round(isnull(@znabavnaokrep * @stopnja/1200 * @Faktor*@Aktivno,0),2)   " & vbCrLf & _
        "						                                else  " & vbCrLf & _
        "							                                set @amortokrep=isnull(@znabavnaokrep-@popravekokrep-@zpopnabavnaokrep,0)  " & vbCrLf & _
        "							" & vbCrLf & _
        "						                                if exists(select * from obracunos where sifraos=@Sifraos and leto=@Leto and mesec=@Zacetek)  " & vbCrLf & _
        "							                                update ObracunOS set sifraos=@Sifraos,grupaos=@grupaos,strmes=@strmes,nahajalisce=@nahajalisce,konto=@konto,amskupina=@amskupina,amstopnja=@stopnja,leto=@Leto ,mesec=@Zacetek,amort=@amort,amort_oslab=@amortoslab,amort_okrep=@amortokrep where sifraos=@Sifraos and leto=@Leto and mesec=@Zacetek " & vbCrLf & _
        "						                                else  " & vbCrLf & _
        "							                                insert into ObracunOS values(@Sifraos,@grupaos,@strmes,@nahajalisce,@konto,@amskupina,@stopnja,@Leto ,@Zacetek,@amort,@amortoslab,@amortokrep)  " & vbCrLf & _
        "							" & vbCrLf & _
        "						                                set @Zacetek=@Zacetek+1  " & vbCrLf & _
        "					                                end  " & vbCrLf & _
        "					" & vbCrLf & _
        "					                                fetch next from zgodovinaosRS  into @tip,@datspremembe,@strmes,@konto,@grupaos,@stopnja,@amskupina,@nahajalisce," & vbCrLf & _
        "					                                @nabavna,@popnabavna,@dataktiv,@nabavnaoslab,@popnabavnaoslab,@nabavnaokrep,@popnabavnaokrep,@OstVredOs  " & vbCrLf & _
        "				                                end  " & vbCrLf & _
        "				" & vbCrLf & _
        "				                                close zgodovinaosRS  " & vbCrLf & _
        "				                                deallocate zgodovinaosrs  " & vbCrLf & _
        "				" & vbCrLf & _
        "			                                END "
                ' The cursor joins ZgodovinaOS to registeros on the asset code. If @SifraOS is
                ' missing from registeros, its history rows drop out of the join and nothing is
                ' written either.
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                ' The message box shows only ex.Message, with _gsUporabnik as its caption, so
                ' which definition failed has to be read from the server's message text.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try
        End Using

        ' Separate connection block, so the indexes are rebuilt even when the procedure section
        ' stopped on an error.
        Using _HDaBase = New HDABase("P", 120)
            ' All drops share this Try, so the first failing drop shows its message and leaves the
            ' remaining indexes in place. Each CREATE for those indexes below then fails and
            ' reports its own message.
            Try
                ' The STRANKE index is touched only when that table exists in this database.
                _HDaBase._sSQL = "SELECT COUNT(*) as stevilo FROM sys.tables " & _
                                 " WHERE NAME='STRANKE'"
                ' All drops run before any create because every create below uses DROP_EXISTING =
                ' OFF. That setting fails while an index of the same name is still on the table.
                If _HDaBase._Izvedi_Sql > 0 Then
                    _HDaBase._sSQL = "SELECT count(*) as stevilo FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[STRANKE]') AND name = N'SIFRA'"
                    iSt = _HDaBase._Izvedi_Sql
                    If iSt > 0 Then
                        ' From this drop until the matching create succeeds, nothing enforces
                        ' uniqueness on SIFRA, so rows written in between can make the create
                        ' fail.
                        _HDaBase._sSQL = "DROP INDEX [SIFRA] ON [dbo].[STRANKE] WITH ( ONLINE = OFF )"
                        _HDaBase._ExecuteStoredProcedure()
                    End If
                End If

                ' Izvedi drop za vse obstojece indekse
                If Not (_HDaBase._JeSinonim("amskupine", "P")) Then
                    ' When _JeSinonim("amskupine", "P") is true, both this drop and the later
                    ' create are skipped.
                    _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[amskupine]') AND name = N'SIFRAAM'"
                    ' _JeSinonim is called again with the same arguments before the create. Both
                    ' calls have to give the same answer for this drop and that create to stay
                    ' paired.
                    iSt = _HDaBase._Izvedi_Sql
                    ' A count of 0 here leaves nothing to drop, and the create further down builds
                    ' SIFRAam fresh.
                    If iSt > 0 Then
                        _HDaBase._sSQL = "DROP INDEX [SIFRAAM] ON [dbo].[amskupine] WITH ( ONLINE = OFF )"
                        _HDaBase._ExecuteStoredProcedure()
                    End If
                End If

                ' For a table that does not exist, OBJECT_ID is null, the count is 0 and nothing
                ' is dropped. The unguarded create for that table further down then fails and
                ' reports it in its own message.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[grupeos]') AND name = N'SIFRAGR'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [SIFRAGR] ON [dbo].[grupeos] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[nahajalisca]') AND name = N'sifranh'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifranh] ON [dbo].[nahajalisca] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' Several tables use the index name sifraos. Index names are unique only per
                ' table, so every check filters by object_id as well as name.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obros]') AND name = N'sifraos'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifraos] ON [dbo].[obros] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' The name letosifra exists on both obros and obrdi. This check reads obros only;
                ' the obrdi copy is checked separately further down.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obros]') AND name = N'letosifra'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [letosifra] ON [dbo].[obros] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' ObracunOS is the table that _spObracunAM and _spObracunAMzaSifro write. Once
                ' both its indexes are dropped, nothing in the database rejects a second row for
                ' the same year, month and asset until letosiframesec is created again.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obracunos]') AND name = N'sifraos'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifraos] ON [dbo].[obracunos] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obracunos]') AND name = N'letosiframesec'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [letosiframesec] ON [dbo].[obracunos] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' obrdi and registerdi carry the same index shapes as obros and registeros, keyed
                ' by sifradi instead of sifraos.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obrdi]') AND name = N'sifradi'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifradi] ON [dbo].[obrdi] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[obrdi]') AND name = N'letosifra'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [letosifra] ON [dbo].[obrdi] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[registeros]') AND name = N'sifraos'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifraos] ON [dbo].[registeros] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[registerdi]') AND name = N'sifradi'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifradi] ON [dbo].[registerdi] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[stroskovnamesta]') AND name = N'sifrasm'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifrasm] ON [dbo].[stroskovnamesta] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' sifradstip is ZgodovinaOS's clustered index, and dropping it rebuilds the
                ' table's nonclustered indexes. With ONLINE = OFF, the table is locked for each
                ' drop and create.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[zgodovinaos]') AND name = N'sifradstip'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifradstip] ON [dbo].[zgodovinaos] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' The function and both procedures filter ZgodovinaOS by sifraos and order by
                ' datspremembe, which follows the leading key columns of sifradstip.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[zgodovinaos]') AND name = N'sifraos'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifraos] ON [dbo].[zgodovinaos] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                ' zgodovinadi uses the same index names as zgodovinaos, sifradstip for the
                ' clustered key and a single-column index, with sifradi in place of sifraos.
                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[zgodovinadi]') AND name = N'sifradstip'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifradstip] ON [dbo].[zgodovinadi] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If

                _HDaBase._sSQL = "SELECT count(*) FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[zgodovinadi]') AND name = N'sifradi'"
                iSt = _HDaBase._Izvedi_Sql
                If iSt > 0 Then
                    _HDaBase._sSQL = "DROP INDEX [sifradi] ON [dbo].[zgodovinadi] WITH ( ONLINE = OFF )"
                    _HDaBase._ExecuteStoredProcedure()
                End If
            Catch ex As Exception
                ' A drop error reaches this handler and ends the drop section at once. The creates
                ' below run regardless, because each sits outside this Try.
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            ' Each create has its own Try, so a failure such as duplicate keys under a UNIQUE
            ' index is shown and the remaining indexes are still built.
            Try
                ' The STRANKE existence check is run again because the drop section kept no record
                ' of its result.
                _HDaBase._sSQL = "SELECT COUNT(*) FROM sys.tables " & _
                                 " WHERE NAME='STRANKE'"
                If _HDaBase._Izvedi_Sql > 0 Then
                    ' Creation fails while STRANKE holds duplicate SIFRA values, and the index
                    ' then stays missing until the duplicates are removed and this runs again.
                    _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [SIFRA] ON [dbo].[STRANKE]([SIFRA] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                    ' Like every index in this method, SIFRA is placed on the [PRIMARY] filegroup,
                    ' whichever filegroup holds the STRANKE table itself.
                    _HDaBase._ExecuteStoredProcedure()
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            If Not (_HDaBase._JeSinonim("amskupine", "P")) Then
                Try
                    ' IGNORE_DUP_KEY = OFF makes a duplicate key an error. The build fails now if
                    ' duplicates exist, and once the index is built, an insert or update that
                    ' would duplicate a key fails as a whole.
                    _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [SIFRAam] ON [dbo].[amskupine]([SIFRAam] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                    _HDaBase._ExecuteStoredProcedure()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, _gsUporabnik)
                End Try
            End If

            Try
                ' SORT_IN_TEMPDB = OFF sorts during the build in the target filegroup, and ONLINE
                ' = OFF holds a table lock for the whole build. Each of these creates therefore
                ' blocks other use of its table while it runs.
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [SIFRAgr] ON [dbo].[grupeos]([SIFRAgr] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [sifranh] ON [dbo].[nahajalisca]([sifranh] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' This index is not unique, so duplicates cannot make it fail and it holds any
                ' number of rows per asset code. The one-row-per-year rule for obros comes from
                ' letosifra further down.
                _HDaBase._sSQL = "CREATE NONCLUSTERED INDEX [sifraos] ON [dbo].[obros]([sifraos] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Also not unique. One row per asset, month and year in ObracunOS is kept by
                ' letosiframesec, not by this index.
                _HDaBase._sSQL = "CREATE NONCLUSTERED INDEX [sifraos] ON [dbo].[obracunos]([sifraos] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' UNIQUE on (Leto, SifraOS) allows one obros row per asset and year. Existing
                ' duplicates make this create fail.
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [letosifra] ON [dbo].[obros] ([Leto] ASC,[SifraOS] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Keeps one ObracunOS row per year, month and asset. The procedures'
                ' exists-then-update logic relies on this, and the zero row for the month before a
                ' 'Z' entry is preceded by a delete so it cannot collide.
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [letosiframesec] ON [dbo].[obracunos] ([Leto] ASC,[mesec] Asc,[SifraOS] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Not unique, matching the obros sifraos index. The one-row-per-year rule on obrdi
                ' comes from letosifra right below.
                _HDaBase._sSQL = "CREATE NONCLUSTERED INDEX [sifradi] ON [dbo].[obrdi]([sifradi] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' UNIQUE on (Leto, Sifradi) allows one obrdi row per code and year, so existing
                ' duplicates make this create fail.
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [letosifra] ON [dbo].[obrdi] ([Leto] ASC,[Sifradi] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Unique on sifraos, so registeros holds each asset code once. The procedures'
                ' join to registeros relies on that to return each history entry once; a duplicate
                ' code would repeat the entry once per matching registeros row.
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [sifraos] ON [dbo].[registeros]([sifraos] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [sifradi] ON [dbo].[registerdi]([sifradi] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                _HDaBase._sSQL = "CREATE UNIQUE NONCLUSTERED INDEX [sifrasm] ON [dbo].[stroskovnamesta]([sifrasm] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Created before the nonclustered sifraos index so that one is built once on the
                ' final layout. The key (SifraOS, DatSpremembe, Tip) allows at most one entry of
                ' each type per asset and date. Creation fails if ZgodovinaOS already has another
                ' clustered index.
                _HDaBase._sSQL = "CREATE UNIQUE CLUSTERED INDEX [sifradstip] ON [dbo].[ZgodovinaOS] ([SifraOS] ASC,[DatSpremembe] ASC,[Tip] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                _HDaBase._sSQL = "CREATE NONCLUSTERED INDEX [sifraos] ON [dbo].[ZgodovinaOS] ([SifraOS] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                ' Not unique, since an asset has many history entries. Uniqueness per asset, date
                ' and type is kept by sifradstip.
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Same rules as the ZgodovinaOS clustered index: at most one entry of each type
                ' per SifraDI and date, and only one clustered index per table.
                _HDaBase._sSQL = "CREATE UNIQUE CLUSTERED INDEX [sifradstip] ON [dbo].[ZgodovinaDI] ([SifraDI] ASC,[DatSpremembe] ASC,[Tip] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            Try
                ' Mirrors the ZgodovinaOS pair: it is built after the clustered sifradstip and is
                ' not unique, since each SifraDI has many entries.
                _HDaBase._sSQL = "CREATE NONCLUSTERED INDEX [sifradi] ON [dbo].[Zgodovinadi] ([Sifradi] Asc) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"
                _HDaBase._ExecuteStoredProcedure()
            Catch ex As Exception
                MessageBox.Show(ex.Message, _gsUporabnik)
            End Try

            ' Reached after the last step whatever the earlier messages reported, so those
            ' messages are the only sign that a step failed.
            mDic._MojMsg("Reindexiranje je uspešno končano.", "Reindexiranje", MessageBoxButtons.OK, _
                         MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, "", "")

        End Using

    End Sub
End Module

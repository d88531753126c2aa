' Moves reference and user data between SQL Server and C1Zip archives in both directions.
' UpdateTable reads a list of table names from the archive's manifest and maps each name to a
' ReferenceUpdateTable handler. It runs the handlers one after another over one shared connection,
' relays their progress as this class's events, and then retries the deletes they queued until a
' pass makes no progress. GenerateDataForCentralDB works the other way: for each name from
' getTableCollectionForAggregation, webExportAddTable fills a DataSet, which is written as a
' schema entry and a data entry in a temporary zip along with a manifest. The zip is then reopened
' to count its entries and, if it is complete, renamed and returned as bytes.
Imports C1.C1Zip
Imports System.Data.SqlClient
Imports System.IO


Public Class ReferenceUpdate

    ''' <summary>
    ''' TableStart and TableEnd give the share of manifest tables finished, times 100; with 4 tables
    ''' the third table starts at 50 and ends at 75.
    ''' </summary>
    Public Event TableStart(ByVal TableName As String, ByVal Percentage As Single)
    Public Event TableEnd(ByVal TableName As String, ByVal Percentage As Single)
    ''' <summary>
    ''' DataStart, DataEnd, RowStart and RowEnd are raised only as relays of the current table
    ''' handler's own events, while UpdateTable has that handler attached.
    ''' </summary>
    Public Event DataStart(ByVal TableName As String)
    Public Event DataEnd(ByVal TableName As String)
    Public Event RowStart(ByVal Percentage As Single)
    Public Event RowEnd(ByVal Percentage As Single)

    ''' <summary>
    ''' Entry name GenerateDataForCentralDB gives to the manifest it writes, and the name its
    ''' completeness check looks for.
    ''' </summary>
    Private Const c_manifestFileName As String = "CentralDBUpdate.Manifest"


    ''' <summary>
    ''' Returns a list of ReferenceUpdateError; an empty list means every table and delete went
    ''' through. A manifest or connection failure returns one Initialisation error straight away,
    ''' while an exception from a table handler closes the connection and propagates to the caller.
    ''' </summary>
    Public Function UpdateTable(ByVal C1ZipFile As C1ZipFile, ByVal ConnectionString As String) As ArrayList
        'Store a list of each table object according to it's entry in the manifest file so only thise tables are processed
        'Any errors are transfered over in a list of ReferenceUpdateErrors
        Dim hsRefTables As Hashtable
        ' Keys must match manifest lines exactly, because the Hashtable lookup is case-sensitive;
        ' a line with no key looks up Nothing and is dropped. Adding the same key twice would
        ' throw while the map is being built.
        hsRefTables = New Hashtable
        hsRefTables.Add("AnalyteGroupAnalyte", New AnalyteGroupAnalyte)
        hsRefTables.Add("AnalyteLabImport", New AnalyteLabImport)
        hsRefTables.Add("AnalyteSoilColourImport", New AnalyteSoilColourImport)
        hsRefTables.Add("AnalyteSoilTextureImport", New AnalyteSoilTextureImport)
        hsRefTables.Add("CropLocation", New CropLocation)
        hsRefTables.Add("CropLocationNEfficency", New CropLocationNEfficency)
        hsRefTables.Add("RALTEVIA_GrainGrade", New RALTEVIA_GrainGrade)
        hsRefTables.Add("RALTEVIA_GrainGradeIncrement", New RALTEVIA_GrainGradeIncrement)
        hsRefTables.Add("Enterprise", New Enterprise)
        hsRefTables.Add("EnterpriseAnalyte", New EnterpriseAnalyte)
        hsRefTables.Add("EnterpriseRegion", New EnterpriseRegion)
        hsRefTables.Add("Evaluation", New Evaluation)
        hsRefTables.Add("EvaluationAnalyteEvalModel", New EvaluationAnalyteEvalModel)
        hsRefTables.Add("EvaluationAnalyteNonTested", New EvaluationAnalyteNonTested)
        hsRefTables.Add("EvaluationAnalyteRange", New EvaluationAnalyteRange)
        hsRefTables.Add("EvaluationEnterprise", New EvaluationEnterprise)
        hsRefTables.Add("EvaluationEvalModel", New EvaluationEvalModel)
        hsRefTables.Add("EvaluationRegion", New EvaluationRegion)
        hsRefTables.Add("FPD_ApplicationType", New FPD_ApplicationType)
        hsRefTables.Add("FPD_Blend", New FPD_Blend)
        hsRefTables.Add("FPD_BlendApplicationType", New FPD_BlendApplicationType)
        hsRefTables.Add("FPD_BlendIngredient", New FPD_BlendIngredient)
        hsRefTables.Add("FPD_BlendRegion", New FPD_BlendRegion)
        hsRefTables.Add("FPD_CompatibilityState", New FPD_CompatibilityState)
        hsRefTables.Add("FPD_Component", New FPD_Component)
        hsRefTables.Add("FPD_ComponentAccuracy", New FPD_ComponentAccuracy)
        hsRefTables.Add("FPD_ComponentRounding", New FPD_ComponentRounding)
        hsRefTables.Add("FPD_ComponentSource", New FPD_ComponentSource)
        hsRefTables.Add("FPD_DisplayType", New FPD_DisplayType)
        hsRefTables.Add("FPD_Ingredient", New FPD_Ingredient)
        hsRefTables.Add("FPD_IngredientApplicationType", New FPD_IngredientApplicationType)
        hsRefTables.Add("FPD_IngredientCompatibility", New FPD_IngredientCompatibility)
        hsRefTables.Add("FPD_IngredientComponent", New FPD_IngredientComponent)
        hsRefTables.Add("FPD_Source", New FPD_Source)
        hsRefTables.Add("FPD_Status", New FPD_Status)
        hsRefTables.Add("FPD_WorkSite", New FPD_WorkSite)
        hsRefTables.Add("FPD_WorkSiteIngredient", New FPD_WorkSiteIngredient)
        hsRefTables.Add("Link_NutrientBalance", New Link_NutrientBalance)
        hsRefTables.Add("Link_NutrientBalanceStraw", New Link_NutrientBalanceStraw)
        hsRefTables.Add("Location", New Location)
        hsRefTables.Add("LocationClimate", New LocationClimate)
        hsRefTables.Add("LocationPastPaddockCrop", New LocationPastPaddockCrop)
        hsRefTables.Add("LocationSoil", New LocationSoil)
        hsRefTables.Add("NAS_Analyte", New NAS_Analyte)
        hsRefTables.Add("NAS_TestType", New NAS_TestType)
        hsRefTables.Add("Ref_Analyte", New Ref_Analyte)
        hsRefTables.Add("Ref_AnalyteGroup", New Ref_AnalyteGroup)
        hsRefTables.Add("Ref_AnalyteRating", New Ref_AnalyteRating)
        hsRefTables.Add("Ref_AnalyteStatus", New Ref_AnalyteStatus)
        hsRefTables.Add("Ref_AnalyteType", New Ref_AnalyteType)
        hsRefTables.Add("Ref_ApplicationComment", New Ref_ApplicationComment)
        hsRefTables.Add("Ref_Component", New Ref_Component)
        hsRefTables.Add("Ref_CottonCompactionFactor", New Ref_CottonCompactionFactor)
        hsRefTables.Add("Ref_CottonCropType", New Ref_CottonCropType)
        hsRefTables.Add("Ref_Crop", New Ref_Crop)
        hsRefTables.Add("Ref_CropType", New Ref_CropType)
        hsRefTables.Add("Ref_RALTEVIABacreCrop", New Ref_RALTEVIABacreCrop)
        hsRefTables.Add("Ref_RALTEVIABacreHortiType", New Ref_RALTEVIABacreHortiType)
        hsRefTables.Add("Ref_RALTEVIABacrePlantPart", New Ref_RALTEVIABacrePlantPart)
        hsRefTables.Add("Ref_RALTEVIAHortiCrop", New Ref_RALTEVIAHortiCrop)
        hsRefTables.Add("Ref_RALTEVIAHortiPlantPart", New Ref_RALTEVIAHortiPlantPart)
        hsRefTables.Add("Ref_RALTEVIAPlantGrowthComparative", New Ref_RALTEVIAPlantGrowthComparative)
        hsRefTables.Add("Ref_RALTEVIAPlantGrowthStage", New Ref_RALTEVIAPlantGrowthStage)
        hsRefTables.Add("Ref_RALTEVIAPlantSoilType", New Ref_RALTEVIAPlantSoilType)
        hsRefTables.Add("Ref_RALTEVIASampleType", New Ref_RALTEVIASampleType)
        hsRefTables.Add("Ref_RALTEVIASoilGrazing", New Ref_RALTEVIASoilGrazing)
        hsRefTables.Add("Ref_RALTEVIASoilLupinHI", New Ref_RALTEVIASoilLupinHI)
        hsRefTables.Add("Ref_RALTEVIASoilTexture", New Ref_RALTEVIASoilTexture)
        hsRefTables.Add("Ref_RALTEVIATestType", New Ref_RALTEVIATestType)
        hsRefTables.Add("Ref_RALTEVIAZone", New Ref_RALTEVIAZone)
        hsRefTables.Add("Ref_EvalModel", New Ref_EvalModel)
        hsRefTables.Add("Ref_EvalModelAnalyte", New Ref_EvalModelAnalyte)
        hsRefTables.Add("Ref_EvalModelIOMode", New Ref_EvalModelIOMode)
        hsRefTables.Add("Ref_EvalModelParameter", New Ref_EvalModelParameter)
        hsRefTables.Add("Ref_GraphRange", New Ref_GraphRange)
        hsRefTables.Add("Ref_GraphType", New Ref_GraphType)
        hsRefTables.Add("Ref_GrowthStage", New Ref_GrowthStage)
        hsRefTables.Add("Ref_Lab", New Ref_Lab)
        hsRefTables.Add("Ref_LabCalc", New Ref_LabCalc)
        hsRefTables.Add("Ref_LabCalcAnalyte", New Ref_LabCalcAnalyte)
        hsRefTables.Add("Ref_ManureApplication", New Ref_ManureApplication)
        hsRefTables.Add("Ref_ManureType", New Ref_ManureType)
        hsRefTables.Add("Ref_Nutrient", New Ref_Nutrient)
        hsRefTables.Add("Ref_PastPaddockCrop", New Ref_PastPaddockCrop)
        hsRefTables.Add("Ref_RecommendationStatus", New Ref_RecommendationStatus)
        hsRefTables.Add("Ref_Region", New Ref_Region)
        hsRefTables.Add("Ref_SampleType", New Ref_SampleType)
        hsRefTables.Add("Ref_Season", New Ref_Season)
        hsRefTables.Add("Ref_SoilColour", New Ref_SoilColour)
        hsRefTables.Add("Ref_SoilTexture", New Ref_SoilTexture)
        hsRefTables.Add("Ref_SoilType", New Ref_SoilType)
        hsRefTables.Add("Ref_Sugar_AdjustedNRate", New Ref_Sugar_AdjustedNRate)
        hsRefTables.Add("Ref_Sugar_CropClass", New Ref_Sugar_CropClass)
        hsRefTables.Add("Ref_Sugar_CropCycle", New Ref_Sugar_CropCycle)
        hsRefTables.Add("Ref_Sugar_DryMass_Rate", New Ref_Sugar_DryMass_Rate)
        hsRefTables.Add("Ref_Sugar_LegumeCrop", New Ref_Sugar_LegumeCrop)
        hsRefTables.Add("Ref_Sugar_LegumeCrop_Credit", New Ref_Sugar_LegumeCrop_Credit)
        hsRefTables.Add("Ref_Sugar_MillByProduct", New Ref_Sugar_MillByProduct)
        hsRefTables.Add("Ref_Sugar_MillByProduct_Credit", New Ref_Sugar_MillByProduct_Credit)
        hsRefTables.Add("Ref_Sugar_NMineralisationIndex", New Ref_Sugar_NMineralisationIndex)
        hsRefTables.Add("Ref_Sugar_Phosphorus_AppRate", New Ref_Sugar_Phosphorus_AppRate)
        hsRefTables.Add("Ref_Sugar_Phosphorus_SorptionClass", New Ref_Sugar_Phosphorus_SorptionClass)
        hsRefTables.Add("Ref_Sugar_PlantType", New Ref_Sugar_PlantType)
        hsRefTables.Add("Ref_Sugar_Potassium_AppRate", New Ref_Sugar_Potassium_AppRate)
        hsRefTables.Add("Ref_Sugar_Sulphur_AppRate", New Ref_Sugar_Sulphur_AppRate)
        hsRefTables.Add("Ref_SugarDistrict", New Ref_SugarDistrict)
        hsRefTables.Add("Ref_TemperatureMineralisation", New Ref_TemperatureMineralisation)
        hsRefTables.Add("Ref_TestTypeType", New Ref_TestTypeType)
        hsRefTables.Add("Ref_TimingComment", New Ref_TimingComment)
        hsRefTables.Add("TestType", New TestType)
        hsRefTables.Add("TestTypeEnterprise", New TestTypeEnterprise)
        hsRefTables.Add("Ref_Climate", New Ref_Climate)
        hsRefTables.Add("Ref_Generic_Lookup", New Ref_Generic_Lookup)
        hsRefTables.Add("Ref_Cotton_GreenManure_Factor", New Ref_Cotton_GreenManure_Factor)
        hsRefTables.Add("Ref_Cotton_Month_Factor", New Ref_Cotton_Month_Factor)
        hsRefTables.Add("Ref_Cotton_PreviousCrop_Factor", New Ref_Cotton_PreviousCrop_Factor)
        hsRefTables.Add("Ref_Cotton_ProductionType", New Ref_Cotton_ProductionType)
        hsRefTables.Add("Ref_Cotton_SoilStructure_Factor", New Ref_Cotton_SoilStructure_Factor)
        hsRefTables.Add("Ref_Cotton_SoilType_Factor", New Ref_Cotton_SoilType_Factor)
        hsRefTables.Add("FPD_Supplier", New FPD_Supplier)
        ' Only the string key is matched against the manifest, so its casing matters here and the
        ' type name's casing does not.
        hsRefTables.Add("Ref_WA_BAcre_PKS", New Ref_WA_BACre_PKS)
        hsRefTables.Add("Ref_WA_Crop_Price", New Ref_WA_Crop_Price)
        hsRefTables.Add("Ref_WA_PastureComposition", New Ref_WA_PastureComposition)
        hsRefTables.Add("Ref_WA_PastureConstant", New Ref_WA_PastureConstant)
        hsRefTables.Add("Ref_WA_PBIStatus", New Ref_WA_PBIStatus)
        hsRefTables.Add("Ref_WA_RainfallZone", New Ref_WA_RainfallZone)
        hsRefTables.Add("Ref_WA_TextureKFactor", New Ref_WA_TextureKFactor)
        ' One connection is shared by every handler, and it is handed to each handler's cnn field
        ' only while that handler is working.
        Dim cnn As SqlConnection
        'When doing deletes it comes back and tries this one at the end
        Dim Deletes As New ArrayList
        'If there is a problem it is fed back out through the errors
        Dim Errors As New ArrayList
        Dim rut As ReferenceUpdateTable

        Dim strmrManifest As C1ZStreamReader
        Try
            ' Any failure to find or open the manifest entry is reported as a single
            ' Initialisation error, before the database is touched.
            strmrManifest = C1ZipFile.Entries("ReferenceUpdate.Manifest").OpenReader
        Catch ex As Exception
            Errors.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Error extracting from Manifest file " & C1ZipFile.FileName & "." & ControlChars.NewLine & "Error: " & ex.Message))
            Return Errors
        End Try

        'Open the manifest file and read through all the tables that are contained in the a/r

        Dim srManifest As StreamReader
        srManifest = New StreamReader(strmrManifest)

        Dim manifestTables As New ArrayList
        ' Each manifest line holds one table name, and the order of the lines is the order the
        ' tables are processed in. A name listed twice adds the same handler instance twice, so
        ' that table is processed twice.
        While srManifest.Peek <> -1
            Dim tableName As String
            tableName = srManifest.ReadLine
            rut = hsRefTables(tableName)
            If Not rut Is Nothing Then manifestTables.Add(rut)
        End While
        ' Closing the StreamReader also closes the zip entry stream it wraps.
        srManifest.Close()

        'Set Up Conenection
        Try
            ' A bad connection string or an unreachable server ends the import with one
            ' Initialisation error, and no table is processed.
            cnn = New System.Data.SqlClient.SqlConnection(ConnectionString)
            cnn.Open()
        Catch ex As Exception
            Errors.Add(New ReferenceUpdateError(Nothing, ReferenceUpdateError.Modes.Initialisation, "Error establishing connection to database." & ControlChars.NewLine & "Error: " & ex.Message))
            Return Errors
        End Try

        ' i starts at 0 and counts finished tables for the percentages; the delete loop later
        ' reuses it as an index.
        Dim i As Integer
        'Update the tables 
        For Each rut In manifestTables
            ' The / operator does floating division, so with 3 tables the second table starts at
            ' (1/3)*100, about 33.3, not at 0.
            RaiseEvent TableStart(rut.TableName, (i / manifestTables.Count) * 100)
            rut.cnn = cnn
            Try

                ' Handlers are attached per table and removed in Finally, so a handler instance
                ' met a second time does not relay each event twice.
                AddHandler rut.DataStart, AddressOf rut_DataStart
                AddHandler rut.DataEnd, AddressOf rut_DataEnd
                AddHandler rut.RowStart, AddressOf rut_RowStart
                AddHandler rut.RowEnd, AddressOf rut_RowEnd

                ' The handler adds the deletes it defers to Deletes and its failures to Errors;
                ' both lists are shared across all tables.
                rut.UpdateTable(C1ZipFile, Deletes, Errors)
            Catch
                ' A table that throws ends the import, so the connection is closed first.
                cnn.Close()
                Throw
            Finally
                RemoveHandler rut.DataStart, AddressOf rut_DataStart
                RemoveHandler rut.DataEnd, AddressOf rut_DataEnd
                RemoveHandler rut.RowStart, AddressOf rut_RowStart
                RemoveHandler rut.RowEnd, AddressOf rut_RowEnd
            End Try
            ' Clearing cnn after each table leaves no handler holding the shared connection once
            ' the loop moves on.
            rut.cnn = Nothing
            i = i + 1
            ' The count goes up before TableEnd is raised, so the last table always reports 100.
            RaiseEvent TableEnd(rut.TableName, (i / manifestTables.Count) * 100)
        Next
        'Now look after the deletes
        If Deletes.Count > 0 Then
            Dim OKToContinue As Boolean
            Dim deleteErrors As ArrayList
            ' Each pass walks the list from the end, so RemoveAt never shifts an entry the pass
            ' has not reached yet. OKToContinue is True only if this pass removed at least one
            ' entry and some are left. Example: 3 deletes, pass 1 removes index 2 and fails the
            ' other two, pass 2 fails both, so the loop stops with two errors.
            Do
                ' deleteErrors is rebuilt on every pass, so only the failures of the last pass are
                ' reported and earlier failures that later succeeded are not.
                deleteErrors = New ArrayList
                OKToContinue = False
                For i = Deletes.Count - 1 To 0 Step -1
                    Dim rud As ReferenceUpdateDelete
                    rud = CType(Deletes(i), ReferenceUpdateDelete)
                    ' The connection is lent to the owning table handler for each single delete
                    ' and taken back straight after.
                    rud.ReferenceUpdateTable.cnn = cnn
                    If rud.ReferenceUpdateTable.deleteItem(rud.ID) Then
                        Deletes.RemoveAt(i)
                        OKToContinue = Deletes.Count > 0
                    Else
                        ' The error text is whatever the handler left in LastError after the
                        ' failed deleteItem call.
                        deleteErrors.Add(New ReferenceUpdateError(rud.ID, ReferenceUpdateError.Modes.Delete, rud.ReferenceUpdateTable.LastError))
                    End If
                    rud.ReferenceUpdateTable.cnn = Nothing
                Next
                'If there is no way it can delete approve one of the Deletes then get out.
            Loop While OKToContinue
            ' deleteErrors is always set after at least one pass, so this adds the deletes that
            ' still failed.
            If Not deleteErrors Is Nothing Then Errors.AddRange(deleteErrors)
        End If
        'Close Connection
        If cnn.State = ConnectionState.Open Then cnn.Close()

        Return Errors
    End Function

    ''' <summary>
    ''' Relays forward the handler's arguments unchanged; they are attached only for the duration of
    ''' each table in UpdateTable.
    ''' </summary>
    Private Sub rut_DataStart(ByVal TableName As String)
        RaiseEvent DataStart(TableName)
    End Sub

    Private Sub rut_DataEnd(ByVal TableName As String)
        RaiseEvent DataEnd(TableName)
    End Sub

    Private Sub rut_RowStart(ByVal Percentage As Single)
        RaiseEvent RowStart(Percentage)
    End Sub

    Private Sub rut_RowEnd(ByVal Percentage As Single)
        RaiseEvent RowEnd(Percentage)
    End Sub
    ''' <summary>
    ''' Builds a new list on every call. The order of the names is the order of the export entries
    ''' and of the manifest lines, and the count sets the expected number of archive entries.
    ''' </summary>
    Public Function getTableCollectionForAggregation() As List(Of String)

        Dim lstTableCollection As New List(Of String)
        '''' If you change anything in this collection then also adjust InterfaceFactory.Sql.InsertScript.frmInserScriptSelection

        lstTableCollection.Add("Contact")
        ' SeasonYear is one of the tables webExportAddTable always exports in full, with no
        ' DateModified filter.
        lstTableCollection.Add("SeasonYear")
        'Adviser
        lstTableCollection.Add("Adviser")
        lstTableCollection.Add("AdviserComment")
        lstTableCollection.Add("AdviserFPD_Blend")
        lstTableCollection.Add("ApplicationComment")
        lstTableCollection.Add("AdviserApplicationComment")
        lstTableCollection.Add("AdviserEvaluation")
        lstTableCollection.Add("AdviserEvaluationModelParameter")
        lstTableCollection.Add("TimingComment")
        lstTableCollection.Add("AdviserTimingComment")

        'Organisation
        lstTableCollection.Add("Organisation")
        lstTableCollection.Add("Farm")
        lstTableCollection.Add("OrganisationReference")
        lstTableCollection.Add("GrowingSeasonComment")
        lstTableCollection.Add("DBVersion")

        'Farm
        lstTableCollection.Add("Paddock")
        lstTableCollection.Add("PaddockPlan")
        lstTableCollection.Add("ManagementZone")
        lstTableCollection.Add("PaddockSection")

        'Nutrigator.FieldData
        lstTableCollection.Add("LabTestGroup")
        lstTableCollection.Add("LabTest")
        lstTableCollection.Add("LabTestAnalyte")

        ' Formulation
        lstTableCollection.Add("OtherBlend")
        lstTableCollection.Add("OtherBlendNutrient")

        'Recommendation
        lstTableCollection.Add("RecommendationGroup")
        ' Several of the recommendation tables below are in webExportAddTable's full-copy set, so
        ' they are exported whole on every run.
        lstTableCollection.Add("Recommendation")
        lstTableCollection.Add("AdviserRecommendation")
        lstTableCollection.Add("RecommendationEvaluation")
        lstTableCollection.Add("RecommendationBlend")
        lstTableCollection.Add("RecommendationBlendActual")
        lstTableCollection.Add("RecommendationBlendActualRate")
        lstTableCollection.Add("RecommendationBlendRate")
        lstTableCollection.Add("RecommendationEvaluationAnalyte")


        'Cloud tables
        lstTableCollection.Add("LabTestPrelogged")
        lstTableCollection.Add("LabTestPreloggedPaddocks")
        lstTableCollection.Add("RecommendationSoilMate")
        lstTableCollection.Add("RecommendationSoilMatePaddocks")

        Return lstTableCollection

    End Function

    ''' <summary>
    ''' Returns the bytes of the final archive. It returns Nothing if the temporary file cannot be
    ''' cleared, or if no final file exists or that file is empty. UpdateDate is the DateModified
    ''' cutoff for tables that are exported as deltas.
    ''' </summary>
    Public Function GenerateDataForCentralDB(ByVal ConnectionString As String, ByVal UpdateDate As DateTime) As Byte()
        Dim zf As C1.C1Zip.C1ZipFile
        Dim strFileForCentralDB As String
        Dim cnn As System.Data.SqlClient.SqlConnection
        Dim fileName As String
        Dim fileBytes As Byte() = Nothing
        Dim schemaFile As String

        Dim lstTables As List(Of String) = getTableCollectionForAggregation()

        cnn = New SqlConnection(ConnectionString)

        'Form a memory stream
        zf = New C1ZipFile

        strFileForCentralDB = "CentralDB" & ".zip"

        Dim strTempSync As String

        ' The whole executable path is upper-cased and the executable's file name is removed,
        ' which leaves its folder with a trailing separator for building the temp, final and log
        ' paths.
        Dim strSync = Application.ExecutablePath
        strSync = Replace(strSync.ToUpper, "SOILMATE.EXE", "")

        ' For example, with folder C:\APP\ the temp file is C:\APP\Temp_V03_CentralDB.zip and the
        ' final file is C:\APP\V03_CentralDB.zip.
        strTempSync = strSync & "Temp_V03_" & strFileForCentralDB
        Dim strVersionChangedFileName As String = ""

        strVersionChangedFileName = strSync & "V03_" & strFileForCentralDB


        ' Any leftover temp file is removed first; if it is still there afterwards, nothing is
        ' exported and Nothing is returned.
        File.Delete(strTempSync)

        If File.Exists(strTempSync) Then
            Return Nothing
        Else
            Try

                ' A single open connection serves every table in every attempt, and Finally closes
                ' it.
                cnn.Open()
                Dim fileCount As Integer = 0
                Dim retryCount As Integer = 0
                Dim archiveComplete As Boolean = False
                ' Up to 3 attempts. archiveComplete is set True once the archive has enough entries,
                ' and that ends the loop early.
                Do
                    'Simply open the file and start filling up the Zip object 
                    zf.Create(strTempSync)
                    zf.CompressionLevel = CompressionLevelEnum.BestCompression

                    Dim tablesCollection As String = ""
                    Dim ds As DataSet
                    Dim strFileEntryData As C1.C1Zip.C1ZStreamWriter

                    ' Each table produces exactly two entries, V3_<table>_Schema.xml and
                    ' V3_<table>_Data.xml.
                    For Each sTable In lstTables
                        'Load a dataset with the tables startes again
                        schemaFile = "V3_" & sTable & "_Schema.xml"
                        fileName = "V3_" & sTable & "_Data.xml"

                        ds = New DataSet

                        ' Adds one DataTable named after sTable to a new DataSet, so each pair of
                        ' entries describes only that table.
                        webExportAddTable(sTable, cnn, ds, UpdateDate)

                        'FIRST do the schema then the data
                        Dim strFileEntrySchema As C1.C1Zip.C1ZStreamWriter = zf.Entries.OpenWriter(schemaFile, True)
                        ' WriteXml does not include the schema by default, so the separate schema
                        ' entry keeps the column types even when a delta returns no rows.
                        ds.WriteXmlSchema(strFileEntrySchema)
                        strFileEntrySchema.Close()

                        strFileEntryData = zf.Entries.OpenWriter(fileName, True)
                        ds.WriteXml(strFileEntryData)
                        strFileEntryData.Close()
                        ' Builds the manifest as one table name per line, the same line-per-table
                        ' format that UpdateTable reads.
                        tablesCollection = tablesCollection + sTable & ControlChars.NewLine
                    Next

                    'write the manifest file and close it.
                    Dim strmwManifest As C1ZStreamWriter = zf.Entries.OpenWriter(c_manifestFileName, True)
                    Dim srManifest As New StreamWriter(strmwManifest)
                    srManifest.Write(tablesCollection)
                    srManifest.Close()

                    ' The zip is closed and reopened so that the entry count reflects what was
                    ' actually stored in the file on disk.
                    zf.Close()

                    zf = New C1ZipFile
                    zf.Open(strTempSync)

                    fileCount = zf.Entries.Count()

                    ' A complete archive has two entries per table plus the manifest; for the 38
                    ' names in getTableCollectionForAggregation that is 77.
                    If fileCount < (lstTables.Count * 2 + 1) Then
                        '' filecount may differ from number of tables but atleast equal to schema file count
                        File.Move(strTempSync, Replace(strVersionChangedFileName, ".zip", "_" & DateAndTime.Now().ToString("yyyyMMddhhmmss.ss") & ".zip"))

                        'check whether all the schema and date files exists
                        For Each sTable In lstTables
                            ' Each missing schema entry, data entry or manifest is logged as one
                            ' line in ExportException.log in the executable's folder.
                            schemaFile = "V3_" & sTable & "_Schema.xml"
                            fileName = "V3_" & sTable & "_Data.xml"
                            If Not zf.Entries.Contains(schemaFile) Then
                                File.AppendAllText(strSync & "ExportException.log", DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - Missing the file " & schemaFile & " in " & strVersionChangedFileName & "_" & Now.ToString("yyyyMMddhhmmss") & "." & ControlChars.NewLine)
                            End If
                            If Not zf.Entries.Contains(fileName) Then
                                File.AppendAllText(strSync & "ExportException.log", DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - Missing the file " & fileName & " in " & strVersionChangedFileName & "_" & Now.ToString("yyyyMMddhhmmss") & "." & ControlChars.NewLine)
                            End If
                        Next
                        If Not zf.Entries.Contains(c_manifestFileName) Then
                            File.AppendAllText(strSync & "ExportException.log", DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - Missing the manifest file in " & strVersionChangedFileName & "_" & Now.ToString("yyyyMMddhhmmss") & "." & ControlChars.NewLine)
                        End If

                    Else
                        archiveComplete = True
                    End If

                    zf.Close()

                    ' The loop makes at most 3 attempts, and stops after the first attempt that
                    ' passes the count check.
                    retryCount = retryCount + 1

                Loop While (archiveComplete = False And retryCount < 3)

                If archiveComplete = True Then
                    ' The previous final archive is deleted first because File.Move will not
                    ' overwrite an existing file.
                    File.Delete(strVersionChangedFileName)
                    If Not File.Exists(strVersionChangedFileName) Then
                        File.Move(strTempSync, strVersionChangedFileName)
                    End If
                End If

                If File.Exists(strVersionChangedFileName) Then
                    ' The whole file is read into an array sized to its length; ReDim takes an
                    ' upper bound, so maxBuf - 1 gives exactly maxBuf bytes.
                    Using fs As FileStream = File.OpenRead(strVersionChangedFileName)
                        Dim maxBuf As Long = fs.Length
                        If maxBuf > 0 Then
                            ReDim fileBytes(maxBuf - 1)
                            fs.Read(fileBytes, 0, maxBuf)
                        End If
                    End Using
                End If


            Catch ex As Exception
                'On error close zip and delete the dodgy files
                zf.Close()
                ' On any failure the partial temp archive is removed before the exception is
                ' rethrown.
                File.Delete(strTempSync)
                'Rethrow
                Throw ex
            Finally
                'Make sure that everything has been closed
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End Try
        End If

        Return fileBytes

    End Function

    ''' <summary>
    ''' Fills ds with the rows of one table, either the whole table or only the rows changed since
    ''' LastDownload. Query failures are rethrown with the table's name.
    ''' </summary>
    Private Sub webExportAddTable(ByVal table As String, ByVal cnn As SqlConnection, ByVal ds As DataSet, ByVal LastDownload As DateTime)
        Dim da As SqlDataAdapter
        'Select case the table to work out what the access method is.

        Dim strSQL As String = ""

        ' UCase makes the table-name match case-insensitive, so the list below only needs
        ' upper-case names.
        Select Case UCase(table)
            ' Thse tables have a record for Central and a record for User and therefore
            '  do not have a key date because thay change hands.  They therefore cannot 
            '  be sent as part of a periodic delta functionality and are thrown down to
            '  the server during the base build
            Case "RECOMMENDATIONEVALUATION", "RECOMMENDATIONEVALUATIONANALYTE", _
                 "RECOMMENDATIONBLEND", _
                 "RECOMMENDATIONBLENDACTUAL", "RECOMMENDATIONBLENDACTUALRATE", "RECOMMENDATIONBLENDGENERIC", _
                 "RECOMMENDATIONBLENDRATE", "RECOMMENDATIONSOILMATE", "RECOMMENDATIONEVALUATIONRYEGRASSNSLINK", _
                 "RECOMMENDATIONEVALUATIONCSBPLIME", "RECOMMENDATIONCSBPBNSSOIL", _
                 "SEASONYEAR"
                ' Tables in this set are copied whole on every export, whatever cutoff is passed
                ' in.
                strSQL = "SELECT * FROM " & table
            Case Else
                strSQL = "SELECT * FROM " & table & " Where DateModified >= @LastDownload"
        End Select

        da = New SqlDataAdapter(strSQL, cnn)
        ' The parameter is added even when the query does not use it. The cutoff is cut down to
        ' the minute, so 14:37:52 becomes 14:37:00, and rows changed earlier in that same minute
        ' are still included.
        da.SelectCommand.Parameters.Add("@LastDownload", SqlDbType.DateTime).Value = LastDownload.Date.AddHours(LastDownload.Hour).AddMinutes(LastDownload.Minute)
        Try
            ' A failed query is thrown on with the table's name, so the export fails instead of
            ' writing empty schema and data entries for it.
            da.Fill(ds, table)
        Catch ex As Exception
            ' The original exception is kept as InnerException, so the underlying SQL error stays
            ' available to the caller.
            Throw New ApplicationException("Error exporting table " & table & "." & ControlChars.NewLine & "Error: " & ex.Message, ex)
        Finally

        End Try

    End Sub

End Class

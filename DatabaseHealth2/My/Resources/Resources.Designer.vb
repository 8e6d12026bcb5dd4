Option Strict On
Option Explicit On
Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DatabaseHealth2.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property _10_off_splash_screen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_10_off_splash_screen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _25_off_splash_screen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_25_off_splash_screen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property aVersion() As String
            Get
                Return ResourceManager.GetString("aVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Crowdfunding() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Crowdfunding", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CrowdFunding2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CrowdFunding2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DeepScanQueries() As String
            Get
                Return ResourceManager.GetString("DeepScanQueries", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Free_Joins_splash_screen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Free_Joins_splash_screen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Icon1() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Icon1", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property MaintenanceSolution() As String
            Get
                Return ResourceManager.GetString("MaintenanceSolution", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NewSplashScreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NewSplashScreen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Podcast() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Podcast", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property QuickScanAd() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("QuickScanAd", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property QuickScanDetails() As String
            Get
                Return ResourceManager.GetString("QuickScanDetails", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Register() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Register", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ReportsXmlConfig() As String
            Get
                Return ResourceManager.GetString("ReportsXmlConfig", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Star_of_lifepng() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Star_of_lifepng", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property tsql10MinCPU() As String
            Get
                Return ResourceManager.GetString("tsql10MinCPU", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlAutoShrinkOn() As String
            Get
                Return ResourceManager.GetString("tsqlAutoShrinkOn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlBackupsForDB() As String
            Get
                Return ResourceManager.GetString("tsqlBackupsForDB", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlBackupsForDB2005() As String
            Get
                Return ResourceManager.GetString("tsqlBackupsForDB2005", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlBigClusteredIndexes() As String
            Get
                Return ResourceManager.GetString("tsqlBigClusteredIndexes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlBlockingHierarchy() As String
            Get
                Return ResourceManager.GetString("tsqlBlockingHierarchy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlColumnInfo() As String
            Get
                Return ResourceManager.GetString("tsqlColumnInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlConnectionsByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlConnectionsByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlCountDatabaseConnections() As String
            Get
                Return ResourceManager.GetString("tsqlCountDatabaseConnections", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlCountServerConnections() As String
            Get
                Return ResourceManager.GetString("tsqlCountServerConnections", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlCPUByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlCPUByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlCPUByQuery() As String
            Get
                Return ResourceManager.GetString("tsqlCPUByQuery", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDatabaseCacheHitRatio() As String
            Get
                Return ResourceManager.GetString("tsqlDatabaseCacheHitRatio", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDatabaseLastBackup() As String
            Get
                Return ResourceManager.GetString("tsqlDatabaseLastBackup", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDatabaseOptions() As String
            Get
                Return ResourceManager.GetString("tsqlDatabaseOptions", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDatabaseOverviewBackups() As String
            Get
                Return ResourceManager.GetString("tsqlDatabaseOverviewBackups", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDatabaseOverviewBackupsRecoveryModel() As String
            Get
                Return ResourceManager.GetString("tsqlDatabaseOverviewBackupsRecoveryModel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqldbHealthPageLifeExpectancyForOneInstance() As String
            Get
                Return ResourceManager.GetString("tsqldbHealthPageLifeExpectancyForOneInstance", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDebtListAllObjects() As String
            Get
                Return ResourceManager.GetString("tsqlDebtListAllObjects", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDebtObjectViewer() As String
            Get
                Return ResourceManager.GetString("tsqlDebtObjectViewer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlDupeIndexStats() As String
            Get
                Return ResourceManager.GetString("tsqlDupeIndexStats", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlFragIndex() As String
            Get
                Return ResourceManager.GetString("tsqlFragIndex", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateIndex1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateIndex1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateIndex2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateIndex2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateJob() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateJob", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSettingsTable() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSettingsTable", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_4() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_5() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_6() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_7() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanup_7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupAll_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_4() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCacheHitRatio_4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupCPU_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryCleanupPageLifeExpectancy_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc_dbHealthHistoryNormalizeData_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc0() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc0", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc1_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc1_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc1_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc1_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc1_3_dbHealthWaitsForOneInstance() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc1_3_dbHealthWaitsForOneInstance", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_4() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_5() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_6() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc2_7() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc2_7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_4() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_5() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_6() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_7() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_8() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_9() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_9", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_9a() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_9a", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_9b() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_9b", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_9c() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_9c", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc3_9d_dbHealthHistoryMonitor() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc3_9d_dbHealthHistoryMonitor", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc4() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc4_1() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc4_1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateSproc5() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateSproc5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateTableConnections() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateTableConnections", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBCreateTables() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBCreateTables", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBDeleteJob() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBDeleteJob", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricDBIndex1WaitsNormalized() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricDBIndex1WaitsNormalized", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricPageLifeExpectancy() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricPageLifeExpectancy", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricPageLifeExpectancyByHour() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricPageLifeExpectancyByHour", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricPlanCacheForDateRange() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricPlanCacheForDateRange", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricPlanCacheForDateRangeByHour() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricPlanCacheForDateRangeByHour", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricQueryWaitsAdvisorFor30Days() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricQueryWaitsAdvisorFor30Days", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricTotalWaitsForInstance() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricTotalWaitsForInstance", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsAdvisorForChart() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsAdvisorForChart", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByDatabaseForTimeSpan() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByDatabaseForTimeSpan", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByDay() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByDay", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByHostForTimeSpan() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByHostForTimeSpan", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByHour() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByHour", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByLoginForTimeSpan() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByLoginForTimeSpan", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByMinute() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByMinute", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsByTimeSpan() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsByTimeSpan", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsFirstAndLastTimeForInstance() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsFirstAndLastTimeForInstance", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsFor1Hour() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsFor1Hour", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsFor30Days() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsFor30Days", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsForTimeRange() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsForTimeRange", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoricWaitsForTimeSpan() As String
            Get
                Return ResourceManager.GetString("tsqlHistoricWaitsForTimeSpan", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistorycDBConnections1() As String
            Get
                Return ResourceManager.GetString("tsqlHistorycDBConnections1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoryDBConnections2() As String
            Get
                Return ResourceManager.GetString("tsqlHistoryDBConnections2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlHistoryDBConnections3() As String
            Get
                Return ResourceManager.GetString("tsqlHistoryDBConnections3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlIdentityColumnUsage() As String
            Get
                Return ResourceManager.GetString("tsqlIdentityColumnUsage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlIndexesBySize() As String
            Get
                Return ResourceManager.GetString("tsqlIndexesBySize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlIndexFragmentationOne() As String
            Get
                Return ResourceManager.GetString("tsqlIndexFragmentationOne", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlLogicalReadsByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlLogicalReadsByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlLogicalWritesByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlLogicalWritesByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlLongRunning() As String
            Get
                Return ResourceManager.GetString("tsqlLongRunning", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlLongRunningCount() As String
            Get
                Return ResourceManager.GetString("tsqlLongRunningCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlMemoryByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlMemoryByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlMissingClusteredIndexesForDB() As String
            Get
                Return ResourceManager.GetString("tsqlMissingClusteredIndexesForDB", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlNeedsParamsCount() As String
            Get
                Return ResourceManager.GetString("tsqlNeedsParamsCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlNeedsParamsCountByDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlNeedsParamsCountByDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlNeedsParamsCountForDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlNeedsParamsCountForDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlNeedsParamsMatch() As String
            Get
                Return ResourceManager.GetString("tsqlNeedsParamsMatch", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlOneTimeUseCount() As String
            Get
                Return ResourceManager.GetString("tsqlOneTimeUseCount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlOneTimeUseQueriesForDatabase() As String
            Get
                Return ResourceManager.GetString("tsqlOneTimeUseQueriesForDatabase", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlPlanCacheForInstance() As String
            Get
                Return ResourceManager.GetString("tsqlPlanCacheForInstance", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlServerInfo() As String
            Get
                Return ResourceManager.GetString("tsqlServerInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlServerPageReadsPerSecond() As String
            Get
                Return ResourceManager.GetString("tsqlServerPageReadsPerSecond", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlServerPageWritesPerSecond() As String
            Get
                Return ResourceManager.GetString("tsqlServerPageWritesPerSecond", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlserverPlanCacheHitRatio() As String
            Get
                Return ResourceManager.GetString("tsqlserverPlanCacheHitRatio", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlServersPlusMore() As String
            Get
                Return ResourceManager.GetString("tsqlServersPlusMore", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlServerUptime() As String
            Get
                Return ResourceManager.GetString("tsqlServerUptime", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlSpaceUsed() As String
            Get
                Return ResourceManager.GetString("tsqlSpaceUsed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlSpidInfo() As String
            Get
                Return ResourceManager.GetString("tsqlSpidInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlStatistics() As String
            Get
                Return ResourceManager.GetString("tsqlStatistics", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlStatisticsAllDatabases() As String
            Get
                Return ResourceManager.GetString("tsqlStatisticsAllDatabases", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlStatisticsRebuildAll() As String
            Get
                Return ResourceManager.GetString("tsqlStatisticsRebuildAll", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlStatisticsRebuildAllDatabases() As String
            Get
                Return ResourceManager.GetString("tsqlStatisticsRebuildAllDatabases", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlTablesWithTriggers() As String
            Get
                Return ResourceManager.GetString("tsqlTablesWithTriggers", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlUnusedIndexes() As String
            Get
                Return ResourceManager.GetString("tsqlUnusedIndexes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlWaits() As String
            Get
                Return ResourceManager.GetString("tsqlWaits", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property tsqlWaitsTotals() As String
            Get
                Return ResourceManager.GetString("tsqlWaitsTotals", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property xmlTechDebtList() As String
            Get
                Return ResourceManager.GetString("xmlTechDebtList", resourceCulture)
            End Get
        End Property
    End Module
End Namespace

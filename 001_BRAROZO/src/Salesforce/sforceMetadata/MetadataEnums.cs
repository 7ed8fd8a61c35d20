using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace Salesforce.sforceMetadata
{
    #pragma warning disable 1591

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FilterOperation
    {
        equals,
        notEqual,
        lessThan,
        greaterThan,
        lessOrEqual,
        greaterOrEqual,
        contains,
        notContain,
        startsWith,
        includes,
        excludes,
        within,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FilterScope
    {
        Everything,
        Mine,
        Queue,
        Delegated,
        MyTerritory,
        MyTeamTerritory,
        Team,
        AssignedToMe,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlexiPageRegionMode
    {
        Append,
        Prepend,
        Replace,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlexiPageRegionType
    {
        Region,
        Facet,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlexiPageType
    {
        AppPage,
        ObjectPage,
        RecordPage,
        HomePage,
        MailAppAppPage,
        CommAppPage,
        CommForgotPasswordPage,
        CommLoginPage,
        CommObjectPage,
        CommQuickActionCreatePage,
        CommRecordPage,
        CommRelatedListPage,
        CommSearchResultPage,
        CommGlobalSearchResultPage,
        CommSelfRegisterPage,
        CommThemeLayoutPage,
        UtilityBar,
        RecordPreview,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowAssignmentOperator
    {
        Assign,
        Add,
        Subtract,
        AddItem,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowComparisonOperator
    {
        EqualTo,
        NotEqualTo,
        GreaterThan,
        LessThan,
        GreaterThanOrEqualTo,
        LessThanOrEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        IsNull,
        WasSet,
        WasSelected,
        WasVisited,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowDataType
    {
        Currency,
        Date,
        Number,
        String,
        Boolean,
        SObject,
        DateTime,
        Picklist,
        Multipicklist,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowProcessType
    {
        AutoLaunchedFlow,
        Flow,
        Workflow,
        CustomEvent,
        InvocableProcess,
        LoginFlow,
        ActionPlan,
        JourneyBuilderIntegration,
        UserProvisioningFlow,
        Survey,
        FieldServiceMobile,
        OrchestrationFlow,
        FieldServiceWeb,
        TransactionSecurityFlow,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowRecordFilterOperator
    {
        EqualTo,
        NotEqualTo,
        GreaterThan,
        LessThan,
        GreaterThanOrEqualTo,
        LessThanOrEqualTo,
        StartsWith,
        EndsWith,
        Contains,
        IsNull,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FlowScreenFieldType
    {
        DisplayText,
        InputField,
        LargeTextArea,
        PasswordField,
        RadioButtons,
        DropdownBox,
        MultiSelectCheckboxes,
        MultiSelectPicklist,
        ComponentInstance,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FolderAccessTypes
    {
        Shared,
        Public,
        Hidden,
        PublicInternal,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FolderShareAccessLevel
    {
        View,
        EditAllContents,
        Manage,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FolderSharedToType
    {
        Group,
        Role,
        RoleAndSubordinates,
        RoleAndSubordinatesInternal,
        Manager,
        ManagerAndSubordinatesInternal,
        Organization,
        Territory,
        TerritoryAndSubordinates,
        AllPrmUsers,
        User,
        PartnerUser,
        AllCspUsers,
        CustomerPortalUser,
        PortalRole,
        PortalRoleAndSubordinates,
        ChannelProgramGroup,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ForecastCategories
    {
        Omitted,
        Pipeline,
        BestCase,
        Forecast,
        Closed,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ForecastingDateType
    {
        OpportunityCloseDate,
        ProductDate,
        ScheduleDate,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum FormFactor
    {
        Small,
        Medium,
        Large,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum Gender
    {
        Neuter,
        Masculine,
        Feminine,
        AnimateMasculine,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum InsightParentType
    {
        Opportunity,
        Account,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum InsightTrendType
    {
        Positive,
        Negative,
        Informational,
        Suggestion,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum InvocableActionType
    {
        apex,
        chatterPost,
        contentWorkspaceEnableFolders,
        emailAlert,
        emailSimple,
        flow,
        metricRefresh,
        quickAction,
        submit,
        thanks,
        thunderResponse,
        createServiceReport,
        deployOrchestration,
        createResponseEventAction,
        generateWorkOrders,
        deactivateSessionPermSet,
        activateSessionPermSet,
        aggregateValue,
        orchestrationTimer,
        orchestrationDebugLog,
        choosePricebook,
        localAction,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum IterationOrder
    {
        Asc,
        Desc,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum KnowledgeCaseEditor
    {
        simple,
        standard,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum KnowledgeLanguageLookupValueType
    {
        User,
        Queue,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum KnowledgeWorkflowAction
    {
        PublishAsNew,
        Publish,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum Language
    {
        en_US,
        de,
        es,
        fr,
        it,
        ja,
        sv,
        ko,
        zh_TW,
        zh_CN,
        pt_BR,
        nl_NL,
        da,
        th,
        fi,
        ru,
        es_MX,
        no,
        hu,
        pl,
        cs,
        tr,
        @in,
        ro,
        vi,
        uk,
        iw,
        el,
        bg,
        en_GB,
        ar,
        sk,
        pt_PT,
        hr,
        sl,
        fr_CA,
        ka,
        sr,
        sh,
        en_AU,
        en_MY,
        en_IN,
        en_PH,
        en_CA,
        ro_MD,
        bs,
        mk,
        lv,
        lt,
        et,
        sq,
        sh_ME,
        mt,
        ga,
        eu,
        cy,
        @is,
        ms,
        tl,
        lb,
        rm,
        hy,
        hi,
        ur,
        bn,
        de_AT,
        de_CH,
        ta,
        ar_DZ,
        ar_BH,
        ar_EG,
        ar_IQ,
        ar_JO,
        ar_KW,
        ar_LB,
        ar_LY,
        ar_MA,
        ar_OM,
        ar_QA,
        ar_SA,
        ar_SD,
        ar_SY,
        ar_TN,
        ar_AE,
        ar_YE,
        zh_SG,
        zh_HK,
        en_HK,
        en_IE,
        en_SG,
        en_ZA,
        fr_BE,
        fr_LU,
        fr_CH,
        de_BE,
        de_LU,
        it_CH,
        nl_BE,
        es_AR,
        es_BO,
        es_CL,
        es_CO,
        es_CR,
        es_DO,
        es_EC,
        es_SV,
        es_GT,
        es_HN,
        es_NI,
        es_PA,
        es_PY,
        es_PE,
        es_PR,
        es_US,
        es_UY,
        es_VE,
        ca,
        eo,
        iw_EO,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LayoutHeader
    {
        PersonalTagging,
        PublicTagging,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LayoutSectionStyle
    {
        TwoColumnsTopToBottom,
        TwoColumnsLeftToRight,
        OneColumn,
        CustomLinks,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LetterheadHorizontalAlignment
    {
        None,
        Left,
        Center,
        Right,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LetterheadVerticalAlignment
    {
        None,
        Top,
        Middle,
        Bottom,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LightningBoltCategory
    {
        IT,
        Marketing,
        Sales,
        Service,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LiveChatButtonInviteEndPosition
    {
        TopLeft,
        Top,
        TopRight,
        Left,
        Center,
        Right,
        BottomLeft,
        Bottom,
        BottomRight,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LiveChatButtonInviteStartPosition
    {
        TopLeft,
        TopLeftTop,
        Top,
        TopRightTop,
        TopRight,
        TopRightRight,
        Right,
        BottomRightRight,
        BottomRight,
        BottomRightBottom,
        Bottom,
        BottomLeftBottom,
        BottomLeft,
        BottomLeftLeft,
        Left,
        TopLeftLeft,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LiveChatButtonPresentation
    {
        Slide,
        Fade,
        Appear,
        Custom,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LiveChatButtonRoutingType
    {
        Choice,
        LeastActive,
        MostAvailable,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LiveChatButtonType
    {
        Standard,
        Invite,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LockoutInterval
    {
        FifteenMinutes,
        ThirtyMinutes,
        SixtyMinutes,
        Forever,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LogCategory
    {
        Db,
        Workflow,
        Validation,
        Callout,
        Apex_code,
        Apex_profiling,
        Visualforce,
        System,
        Wave,
        All,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LogCategoryLevel
    {
        None,
        Finest,
        Finer,
        Fine,
        Debug,
        Info,
        Warn,
        Error,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LogType
    {
        None,
        Debugonly,
        Db,
        Profiling,
        Callout,
        Detail,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum LookupValueType
    {
        User,
        Queue,
        RecordType,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ManageableState
    {
        released,
        deleted,
        deprecated,
        installed,
        beta,
        @unmanaged,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MappingOperation
    {
        Autofill,
        Overwrite,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MatchingMethod
    {
        Exact,
        FirstName,
        LastName,
        CompanyName,
        Phone,
        City,
        Street,
        Zip,
        Title,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MatchingRuleStatus
    {
        Inactive,
        DeactivationFailed,
        Activating,
        Deactivating,
        Active,
        ActivationFailed,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MaxLoginAttempts
    {
        ThreeAttempts,
        FiveAttempts,
        TenAttempts,
        NoLimit,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MilestoneTimeUnits
    {
        Minutes,
        Hours,
        Days,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MilestoneTypeRecurrenceType
    {
        none,
        recursIndependently,
        recursChained,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ModerationRuleAction
    {
        Block,
        FreezeAndNotify,
        Review,
        Replace,
        Flag,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ModerationRuleType
    {
        Content,
        Rate,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum MonitoredEvents
    {
        AuditTrail,
        Login,
        Entity,
        DataExport,
        AccessResource,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum NavType
    {
        Standard,
        Console,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum NetworkPageOverrideSetting
    {
        Designer,
        VisualForce,
        Standard,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum NetworkStatus
    {
        UnderConstruction,
        Live,
        DownForMaintenance,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum NetworkUserType
    {
        Internal,
        Customer,
        Partner,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum NextOwnerType
    {
        adhoc,
        user,
        userHierarchyField,
        relatedUserField,
        queue,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum ObjectFilterOperator
    {
        @with,
        without,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PageComponentType
    {
        links,
        htmlArea,
        imageOrNote,
        visualforcePage,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PageComponentWidth
    {
        narrow,
        wide,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PeriodTypes
    {
        Month,
        Quarter,
        Week,
        Year,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PermissionSetTabVisibility
    {
        None,
        Available,
        Visible,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PlatformActionGroupCategory
    {
        Primary,
        Overflow,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PlatformActionListContext
    {
        ListView,
        RelatedList,
        ListViewRecord,
        RelatedListRecord,
        Record,
        FeedElement,
        Chatter,
        Global,
        Flexipage,
        MruList,
        MruRow,
        RecordEdit,
        Photo,
        BannerPhoto,
        ObjectHomeChart,
        ListViewDefinition,
        Dockable,
        Lookup,
        Assistant,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PlatformActionType
    {
        QuickAction,
        StandardButton,
        CustomButton,
        ProductivityAction,
        ActionLink,
        InvocableAction,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PlatformCacheType
    {
        Session,
        Organization,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PlatformEventType
    {
        HighVolume,
        StandardVolume,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PortalRoles
    {
        Executive,
        Manager,
        Worker,
        PersonAccount,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum PortalType
    {
        CustomerSuccess,
        Partner,
        Network,
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.7.2612.0")]
    [XmlType(Namespace = "http://soap.sforce.com/2006/04/metadata")]
    public enum Possessive
    {
        None,
        First,
        Second,
    }

    #pragma warning restore 1591
}

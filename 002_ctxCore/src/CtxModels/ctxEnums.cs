/*
 * Groups the program's numeric code sets as enums nested in ctxConstants, written as
 * ctxConstants.Name.Member without creating an instance. Some sets number their members implicitly
 * from zero, while others pin values, leave gaps or mix both, so a member's number depends on its
 * position as well as on any initializer. ctxCodeTypes and ctxUserSettingTypes also give second
 * names to existing values, so turning one of those values back into a name is ambiguous.
 * Inserting or reordering implicitly numbered members renumbers every member after them, up to the
 * next explicit value.
 */
namespace ctxCore.CtxModels
{
    public class ctxConstants
    {
        /// <summary>
        /// The constructor does nothing; the nested enums are reached through the type name, so no
        /// ctxConstants object is needed to use them.
        /// </summary>
        public ctxConstants()
        {

        }

        /// <summary>
        /// Members are numbered 0 to 11 in list order, from ctxPassenger 0 to ctxMarker 11, so an
        /// unassigned field of this type reads as ctxPassenger.
        /// </summary>
        public enum RequestUserTypes
        {
            ctxPassenger,
            ctxOrganisation,
            ctxPupil,
            ctxSchool,
            ctxDriver,
            ctxPA,
            ctxFurnitureDonor,
            ctxFurnitureClient,
            ctxDestination,
            ctxOperator,
            ctxRun,
            ctxMarker
        };

        /// <summary>
        /// NoneSelected is pinned to -1 so the views count up from 0: DriversOwnView 0,
        /// VehDiaryView 1, and so on up to SingleVehicleView 4. An unassigned field holds 0, which
        /// is DriversOwnView and not NoneSelected.
        /// </summary>
        public enum ScheduleViews
        {
            NoneSelected=-1,
            DriversOwnView,
            VehDiaryView,
            StandardScheduleView,
            RunsView,
            SingleVehicleView



        }

        /// <summary>
        /// Invalid takes 0, so an unassigned value of this type reads as Invalid.
        /// </summary>
        public enum AppPreferencesTypes
        {
            Invalid,
            valroLiaApplication
        }

    /// <summary>
    /// StandardPickup 0 and StandardDropOff 1 are implicit, then SlotStart jumps to 3 and the rest
    /// follow on: SlotEnd 4, MultiPickUp 5, MultiDropOff 6, Marker 7, RunStart 8, RunEnd 9. No
    /// member has the value 2.
    /// </summary>
    public enum ShedStopTypes
        {
         StandardPickup,
         StandardDropOff,
         SlotStart = 3,
         SlotEnd,
         MultiPickUp,
         MultiDropOff,
         Marker,
         RunStart,
         RunEnd
        };

        /// <summary>
        /// LatLong 0, OS 1, Other 2, in list order.
        /// </summary>
        public enum XYFormat
        {
            LatLong, OS,Other
        }
        /// <summary>
        /// Values start at 1, so 0, the value of an unassigned field of this type, matches no
        /// member and Enum.IsDefined returns false for it.
        /// </summary>
        public enum ctMsgBoxResults
        {
            ctOk = 1,
            ctYes = 2,
            ctNo = 3,
            ctCancel = 4
        }

        /// <summary>
        /// ctOKOnly is 0 and the rest follow in list order up to ctYesNoCancel 3.
        /// </summary>
        public enum ctMsgBoxTypes
        {
            ctOKOnly,
            ctYesNo,
            ctValidation,
            ctYesNoCancel
        }

        /// <summary>
        /// 0 to 10 run in order, then StoreCustomerCategories jumps to 80, so 11 to 79 belong to no
        /// member.
        /// </summary>
        public enum ctxCategoryTypes
        {
            PassengerCategories=0,
            PupilCategories=1,
            OrganisationCategories=2,
            DestinationCategories=3,
            DriverCategories=4,
            PassAssistantCategories=5,
            SchoolCategories=6,
            JourneyCategories=7,
            StoreDonorCategories=8,
            StoreClientCategories=9,
            StoreFurnitureParentCategories=10, 
            StoreCustomerCategories=80
        }

        /// <summary>
        /// Every member carries an explicit value, listed out of numeric order: -1 to -5,
        /// InvalidCode 0, then positive codes up to 162. Because the list is unsorted, finding an
        /// unused code means scanning all of it. An unassigned field reads as InvalidCode.
        /// </summary>
        public enum ctxCodeTypes
        {
             ctxServices = -1,
            ctxZones = -2,
            ctxMobileDevices = -3,
            ctxDatabases = -4,
           
            ChargeRates = -5,
           
            InvalidCode = 0,
            ctxSystemDeleteReasons = 3,
            ctxSystemSuspendReasons = 4,
            ctxSystemPurposes = 9,
            ctxSystemPassengerTypes = 10,
            ctxSystemUserAssementTypes = 11,
            ctxSystemWorkerAssementTypes = 12,
            ctxSystemRiskAssors = 14,
            ctxSystemMobilityEquipment = 16,
            ctxSystemDestinationTypes = 17,
            ctxSystemGarageTypes = 18,
            ctxContractEventTypes=109,
            ctxSystemAccountsCategories = 24,
            ctxSystemAccountsDepartments = 25,
            /// <summary>
            /// The VatType alias below also has the value 26, so the two names compare equal,
            /// converting 26 to text may give either name, and a switch cannot list both as
            /// separate cases.
            /// </summary>
            ctxSystemVATRates = 26,
            ctxSystemFreqTypes = 47,
            ctxTaskTypes = 57,
            ctxContractTypes = 58,
            ctxPNCStatus = 77,
            ctxStaffGroups = 80,
            ctxVehiclePackages = 86,
            ctxSystemUserType = 93,
            ctxZoneOwners = 94,
            ctxRequestReasons = 97,
            ctxPassengerReferalAgencies = 15,
            ctxPassengerExtended1 = 19,
            ctxPassengerExtended2 = 20,
            ctxPassengerExtended3 = 21,
            ctxPassengerExtended4 = 22,
            ctxPassengerExtended5 = 23,
            ctxPassengerAccessOptions = 84,
            ctxPassengerEventTypes = 102, 
            ctxDestinationOther = 34,
            ctxDestinationEventTypes = 106,
            ctxOperatorDeleteReasons = 7,
            ctxOperatorTypes = 13,
            ctxTrancheCategories = 98,
            ctxOperatorEventTypes = 108,
            ctxRunDeleteReasons = 29,
            ctxRunEventTypes=110,
            ctxFurnitureDeleteReasons = 40,
            ctxFurnitureSlotDeleteReasons = 41,
            ctxFurnitureLocations = 42,
            ctxFurnitureRefusalReasons = 78,
            ctxDonorDeleteReasons = 37,
            ctxDonorSources = 39,
            ctxDonorTypes=79,

            ctxfuClientDeleteReasons = 43,
            ctxfuClientAgencies = 45,
            ctxfuClientEligibilityTypes = 46,
            ctxfuTableNameTypes=111,
            ctxEdTermExceptionTypes = 48,
            ctxSchoolTypes = 49,
            ctxPupilEventTypes = 51,
            ctxPupilDeleteReasons = 52,
            ctxPupilSupsendReasons = 53,
            ctxSchoolDeleteReasons = 54,
            ctxPupilTRRejectionReasons = 55,
            ctxSchoolYears = 56,
            ctxPupilAccessOptions = 85,
            ctxBusPassTypes=96,
            ctxSchoolEventTypes = 107,
            ctxOrgFundingTypes = 61,
            ctxOrgOrganisationTypes = 62,
            ctxOrgExtended1 = 63,
            ctxOrgExtended2 = 64,
            ctxOrgExtended3 = 65,
            ctxOrgExtended4 = 66,
            ctxOrgExtended5 = 67,
            ctxOrgEventTypes = 103,
            ctxPATrainingLevels = 74,
            ctxPATypes = 75,
            ctxPAExtended1 = 76,
            ctxPAEventTypes = 105,
            ctxPATrainingTypes=119,
            ctxDriverLicenceCats = 70,
            ctxDriverTrainingLevels = 71,
            ctxDriverTypes = 72,
            ctxDriverExtended1 = 73,
            ctxDriverEventTypes = 104,
            ctxDriverTrainingTypes=120,
            ctxLicenceCategories=121,
            ctxVehicleTypes = 87,
            ctxVehicleOwnership = 88,
            ctxVehicleFuelType = 89,
            ctxVehicleDiaryCategory = 90,
            ctxVehicleDetails = 91,
            ctxVehicleEvents = 92,
            ctxMainIncidentTypes=115,
            ctxPartsCats=116,
            ctxJobSheetTypes=117,
            ctxfuClientsDeleteReasons = 83,
            ctxCustomerUdef1=112,
            ctxCustomerAccountType=113,
            ctxCustomerAccountStatus=114,
            ctxAccountInvoiceStatus=125,
            ctxAccountInvoiceType=126,
            ctxAccountInvoiceLineType=127,
            ctxAccountTransactionPaymentType=135,
            ctxRequestCancellationReasons=118,
            ctxTenderTypes=122,
            ctxJourneyCats=123,
            ctxChargeNames = 128,
            ctxPupilItems = 129,
            ctxPassengerItems = 130,
            ctxOrganisationItems = 131,
            ctxDriverItems = 132,
            ctxPAItems = 133,
            ctxOperatorItems = 134,
            ctxStaffDiaryEventTypes = 136,
            ctxAccountLineItemTypes=137,
            ctxStaffTeams=138,
            ctxCatchmentTypes=139,
            RoadNetSpeeds =140,
            WalkingNetSpeeds =141,
            PublicTransportNet =142,
            PupilTransportStatus = 143,
            ContactRoles = 144,
            RunGroups = 145,
            PostTypes=146,
            ctxVehEvents=147,
            WebEthnicity=148,
            WebAccomType=149,
            TenderLists=150,
            BSOGTypes=151,
            StoreDiscount=152,
            StoreCustomerEventTypes=153,
            StoreCustomerItems=154,
            StoreFurnitureLists=155,
            StoreFurnitureCategories=156,
            MileageTypes=157,
            ctxPupilStages=158,
            ProgressTypes=159,
            CashCollectedTypes = 160,
            UserTags = 161,
            /// <summary>
            /// A member appended after the VatType alias without an initializer would take 27, one
            /// past VatType's 26, rather than 163, so new codes need an explicit value.
            /// </summary>
            StaffTags = 162,
            /// <summary>
            /// The VAT rates code list under the name the invoicing program uses.
            /// </summary>
            VatType = ctxSystemVATRates



        }

        /// <summary>
        /// ctxDailyBased is 0 and the others follow in list order up to ctxListBased 3.
        /// </summary>
        public enum ctxFrequencyUnits
        {
            ctxDailyBased,
            ctxMonthlyBased,
            ctxEveryNumberOfDays,
            ctxListBased
        }

        /// <summary>
        /// Values rise in list order with gaps (0, 5, 6, 10, 20), so comparing two members
        /// numerically matches their list order. A number in a gap, such as 7, is no member.
        /// </summary>
        public enum ctxJourneyProgress
        {
            NotStarted = 0,
            InProgress = 5,
            DriverCompleted = 6,
            Completed = 10,
            Invoiced = 20
        }
        /// <summary>
        /// There are only two members, 0 and 50, and an unassigned field reads as Current.
        /// </summary>
        public enum ctxJourneyStatus
        {
            Current = 0,
            Cancelled = 50

        }


            /// <summary>
            /// ctxInvalid is 0, the value an unassigned field holds.
            /// </summary>
            public enum ctxObjectModelTypes
        {
            ctxInvalid = 0,
            ctxEqualOpps = 1,
            ctxCategories = 2
        }

        /// <summary>
        /// 0 to 8 run in order, then the values jump. ctxOTVehs 51 is listed before ctxOTOrgs 50
        /// and ctxOTCustomerStore is 80, so list order is not numeric order here.
        /// </summary>
        public enum ctxOwnerTypes
        {
            ctxOTPassenger =0,
            ctxOTDriver=1,
            ctxOTPA=2,
            ctxOTPupils=3,
            ctxOTBusStops=4,
            ctxOTSchools=5,
            ctxOTOperators=6,
            ctxOTContracts=7,
            ctxOTRuns=8,
            ctxOTVehs=51,
            ctxOTOrgs=50,
            ctxOTCustomerStore=80,
        }

        /// <summary>
        /// ctxOrganisations is pinned to 1 and each later member adds one, making ctxCustomerStore
        /// 46; ctxProject then jumps to 50. No member is 0, so an unassigned field of this type
        /// matches none.
        /// </summary>
        public enum ctxRecordIcons
        {
            ctxOrganisations =1,
            ctxBusStops,
            ctxOperator,
            ctxPupil,
            ctxPassengers,
            ctxRuns,
            ctxSchools,
            ctxFind,
            ctxNew,
            ctxContract,
            ctxDriver,
            ctxPAs,
            ctxPeople,
            ctxPlaces,
            ctxRequestStandard,
            ctxRequestRegular,
            ctxJourney,
            ctxVehicles,
            ctxZones,
            ctxMileage,
            ctxStaff,
            ctxReport,
            ctxLetter,
            ctxRepFolder,
            ctxGenItem,
            ctxInfo,
            ctxTravelPass,
            ctxRequestException,
            ctxVehicleEvents,
            ctxCars,
            ctxPeopleCarrier,
            ctxLargeBus,
            ctxVans,
            ctxWheelchairUser,
            ctxSmallBus,
            ctxGarage,
            ctxFuel,
            ctxTraining,
            ctxAssessment,
            ctxCustomer,
            ctxMobileDevice,
            ctxCreditNote,
            ctxTenderList,
            ctxStopPoints,
            ctxDriversVehicles,
            ctxCustomerStore,
            ctxProject = 50

        }

        /// <summary>
        /// Vehicle 0 to VehicleRun 4, in list order.
        /// </summary>
        public enum ctxResourceTypes
        {
            Vehicle,
            Run,
            Driver,
            Provider,
            VehicleRun

        }
 /// <summary>
 /// Thirteen members numbered 0 to 12 in list order, from ctxPassengerSearch 0 to ctxCustomerSearch
 /// 12.
 /// </summary>
 public enum ctxSearchTypes
        {
            ctxPassengerSearch,
            ctxDestinationSearch,
            ctxOperatorSearch,
            ctxPlatformSearch,
            ctxExpressRunSearch,
            ctxGeneralPeopleSearch,
            ctxGeneralPlacesSearch,
            ctxRolesSearch,
            ctxAddressProviderSearch,
            ctxSchoolSearch,
            ctxRunSearch,
            ctxContractSearch,
            ctxCustomerSearch

        }

        /// <summary>
        /// Nineteen members numbered 0 to 18 in list order, from ctxApplication 0 to ctxTaxiCard
        /// 18.
        /// </summary>
        public enum ctxSecurityFrameWorkRecTypes
        {
            ctxApplication,
            ctxPlaces,
            ctxPeople,
            ctxFleet,
            ctxPassengers,
            ctxBusStops,
            ctxContracts,
            ctxDrivers,
            ctxOperators,
            ctxOrgs,
            ctxPAs,
            ctxPupils,
            ctxRuns,
            ctxSchools,
            ctxVehicles,
            ctxInvoices,
            ctxStoreApplication,
            ctxBlue,
            ctxTaxiCard
        }

        /// <summary>
        /// Eighteen members numbered 0 to 17 in list order, from ctxColDel 0 to ctxEndPoint 17.
        /// </summary>
        public enum ctxSlotTypes
        {
            ctxColDel,
            ctxColOnly,
            ctxDelOnly,
            ctxServiceBreak,
            ctxDriversBreak,
            ctxDRTSlot,
            ctxInfopoint,
            ctxBusStop,
            ctxSchool,
            ctxDriver,
            ctxPA,
            ctxZone,
            ctxParentZone,
            ctxRunSection,
            ctxSimplePassListItem,
            ctxNapTanStop,
            ctxStartPoint,
            ctxEndPoint
        }

        /// <summary>
        /// 0 to 3 run in order, then suspended is 30, cancelled 50 and refused 55. An unassigned
        /// field reads as telriNexStatus.
        /// </summary>
        public enum ctxStatus
        {
            telriNexStatus = 0,
            ctxIssued = 1,
            ctxReIssued = 2,
            ctxPrimaryTraining = 3,
            ctxSuspendedStatus = 30,
            ctxCancelledStatus = 50,
            ctxRefusedStatus =55
        }
        /// <summary>
        /// None is 0, and the two providers are pinned to 23 and 24.
        /// </summary>
        public enum ctxSupportedProviders
        {
            None,
            OSPlaces = 23,
            OneScotland3 =24
        }

        /// <summary>
        /// Members are numbered implicitly from 0, with two explicit jumps, and the count runs on
        /// to RouteBuilderUserPrefs at 59. Inserting a member before a jump shifts everything up to
        /// it and can cause a clash. For example, two members inserted before VTMonWindowsLocation
        /// would push it from 10 to 12, the value of PupilWorkspaceLocation.
        /// </summary>
        public enum ctxUserPrefs
        {
            VehDiaryOptions,
            RibbonTheme,
            SchoolGISConfigPath,
            DestGISConfigPath,
            GeneralGISConfigPath,
            MappingMultiWindow,
            MappingWindowLocation,
            ModelWindowLocation,
            ConManWindowLocation,
            ShedGISWindowLocation,
            VTMonWindowsLocation,
            /// <summary>
            /// Pinned to 12 after VTMonWindowsLocation at 10, so 11 is unused; the members below
            /// count on from 12.
            /// </summary>
            PupilWorkspaceLocation = 12,
            MainQuickMenu,
            PAWorkspaceLocation,
            DonorWorspaceLocation,
            ClientWorspaceLocation,
            CollectiontWorspaceLocation,
            OrdersWorspaceLocation,
            DriverWorkspaceLocation,
            TenderBuilderLocation,
            SchoolPlannerLocation,
            VehDiaryLocation,
            ExpressFormLoaction,
            PassengerWorkspaceLocation,
            DestinationWorkspaceLocation,
            SchoolWorkspaceLocation,
            OrgWorkspaceLocation,
            NapTanManLocation,
            ScratchPadLocation,
            PostTripLocation,
            FreqDesPos,
            DefMapPos,
            WorkspacesChoice,
            QuickViewLocation,
            NewVehDiaryOptions,
            UserWorkspaceSettings,
            /// <summary>
            /// Pinned to 38 after UserWorkspaceSettings at 36, so 37 is unused.
            /// </summary>
            VehDayLocation = 38,
            VehDayOptions,
            CustomersStoreWorspaceLocation,
            StoreOrderFormLocation,
            StoreColFormLocation,
            FurnitureWorkspaceLocation,
            TravelPassWSLocation,
            ShedOptions,
            VehicleWorkspace,
            PlannerOptions,
            ctxMainWindowLocation,
            ctxPostripWSOptions,
            ScheduleWindowLocation,
            ScheduleUserOptions,
            XpressOptions,
            UserColors,
            OutingFromLocation,
            OutingUserPrefs,
            PupilImportLocation,
            pupilImportOptions,
            RouteBuilderLocation,
            RouteBuilderUserPrefs
        }
        /// <summary>
        /// InvalidSetting is 0, the value of an unassigned field. Numbering is implicit between
        /// explicit jumps, which leave 8, 9, 16, 18, 48, 61, 62, 75 and 138 unused; the last
        /// setting with a value of its own, DiagMode, is 204.
        /// </summary>
        public enum ctxUserSettingTypes
        {
            InvalidSetting,
            PasMembershipMonths,
            PasUdef1Name,
            PasUdef2Name,
            PasUdef3Name,
            PasUdef1Rules,
            PasUdef2Rules,
            PasUdef3Rules,
            /// <summary>
            /// Pinned to 10 after PasUdef3Rules at 7, so 8 and 9 are unused; the members below
            /// count on to ctxScheduleShedShowVehServices at 15.
            /// </summary>
            AddressingAddressProvider = 10,
            AddressingAddressProviderURL,
            AddressingAddressProviderXY,
            AddressingDefaultCounty,
            AddressingDefaultTown,
            ctxScheduleShedShowVehServices,
            ctxScheduleDefStartDays = 17,
            EducationPupilEligibilityReason = 19,
            EducationPupilExpiryDate,
            SuggestionsSugType,
            SuggestionsSugDays,
            EmailHost,
            EmailPort,
            EmailFrom,
            ctxUpdateUnallocated,
            ctxDefaultUserWorkspace,
            ctxHideUserWorkspace,
            EducationPupilLeavingMonth,
            PasUdef4Name,
            PasUdef5Name,
            OrgMembershipMonths,
            OrgUdef1Name,
            OrgUdef2Name,
            OrgUdef3Name,
            OrgUdef4Name,
            OrgUdef5Name,
            DriverUdef1Name,
            DriverUdef2Name,
            DriverUdef3Name,
            PAUdef1Name,
            PAUdef2Name,
            PAUdef3Name,
            DriverLicenceCheckMonths,
            CustomersDef1Name,
            CustomersDef2Name,
            DefJourneyMins,
            /// <summary>
            /// Pinned to 49 after DefJourneyMins at 47, so 48 is unused.
            /// </summary>
            MinRVWidth = 49,
            DriverRequestObjective,
            DriverRequestSubjective,
            DriverRequestService,
            DriverRequestAccRef,
            DriverRequestPassType,
            PARequestObjective,
            PARequestSubjective,
            PARequestService,
            PARequestAccRef,
            PARequestPassType,
            AllowDropDownCodeEdit,
            /// <summary>
            /// Pinned to 63 after AllowDropDownCodeEdit at 60, so 61 and 62 are unused.
            /// </summary>
            DefPupilService = 63,
            OrganisationsCreditLimit,
            PassengersCreditLimit,
            ctxMobileUpdateMins,
            ctxMobileChangeRun,
            ctXpressRunMode,
            ctXpressAheadDays,
            ctXpressStartDay,
            InvoiceUdef1Name,
            InvoiceUdef2Name,
            InvoiceUdef3Name,
            DefaultDriversType,
            /// <summary>
            /// Pinned to 76 after DefaultDriversType at 74, so 75 is unused.
            /// </summary>
            DocumentMode = 76,
            EventsMode,
            UseVehiclesDriver,
            UseDriversVeh,
            ExcludePAsFromContracts,
            UseStaffAsRiskAssesors,
            ApplyCTXLiveLinkRules,
            AccountsApplication,
            AccountsUseLastDayOfMonth,
            DefRiskAssesmentLife,
            AutoBuildPARequests,
            MaxTrancheTrancheStatus,
            PupilLeaveDateWeighting,
            AvailabilityMorningDef,
            AvailabilityAfternoonDef,
            AvailabilityEveningDef,
            DefaultDatabase,
            PupilMaxDistance,
            AllowedRequestUserTypes,
            AllowDatabaseMenuEdit,
            DirectDistCalcSpeed,
            MaxRunJourneyLen,
            RunReqFormSize,
            MessageStaffGroup,
            ContractExcludeUserType,
            DiaryVehDescriptionField,
        ReportsSubFolder,
        CatchmentCheckStyle,
            PupilMaxDistFromStop,
            PupilsDefHomeToSchool,
            AutoCompleteVehReqs, 
            GISEnabled,
            gisUnits,
            BasePlaceId,
            AllowReportEdit,
            FrequencyLevel,
            RoutingEnabled,
            FreqAutoGen,
            RoutingWorkingPath,
            MinPickUpMins,
            MinWCPickUpMins,
            ObjectiveSubjectiveLevel,
            RoutingNetLocation,
            PasswordExpiryDays,
            ProxyDomainServerAndPort,
            ProxyUser,
            ProxyEncryptedPWD,
            AutoPlanSeatingOptions,
            OutOfZoneName,
            EducationPupilStartMonth,
            StartDateWeighting,
            PupilQuickRequestLength,
            StoreSlotTypeDisplay,
MappingURL,
            MappingType,
            RoutingType,
            DiaryOperatorType,
            AllowOpChoice,
            AllowCompleteInHistory,
            AllowScheduleComplete,
            HideVehiclesInHistory,
            HideVehicleOptionsOnRequest,
            /// <summary>
            /// Pinned to 139 after HideVehicleOptionsOnRequest at 137, so 138 is unused. Implicit
            /// numbering resumes from here, giving for example EmailUserName 147, AllowAutoSignIn
            /// 190 and EmailUseSharedInbox 198.
            /// </summary>
            ManageGreyFleet = 139,
            AutoPostCodeCentre,
            PupilSchoolYearChangeMonth,
            AddressingAddressProviderProxy,
            AddressingAddressProviderProxyUser,
            AddressingAddressProviderProxyPWD,
            AddressingAddressProviderServiceUser,
            AddressingAddressProvideServicePWD, 
            EmailUserName, 
            EmailPassword,
            AllowStoreClientEdit,
            StoreClientLife,
            DayPlannerDefaultDriverLock,
            DriverCheckLevel,
            StoreImagePath,
            StoreDefScheduleWindow,
            CarSchemeDefaults,
            InfoFreqList,
            ctxLiveUserName,
            ctxLivePassword,
            ctxLiveKey,
            ctxLiveURL,
            what3words,
            PupilStagePeriod,
            DbRef,
            DbRef1,
            DefAddMode,
            AutoCalcTimes,
            DefaultInternalRate,
            HideDueTimes,
            DeleteFurnPicsWhenSold,
            ctxLiveAdminEmail,
            DefaultPassengerAccountType,
            DefaultOrganisationAccountType,
            DefaultPassengerCompanyId,
            DefaultOrganisationCompanyId,
            RatingsMaxLevel,
            RatingsRequireUser,
            DefaultPinSize,
            UseVersionThreeReports,
            AnonymiseOnArchive,
            UseCTXWebServices,
            GDPROptions,
            SystemViewVersion,
            ServiceDiaryHours,
            SystemDbVersion,
            SystemSerialNo,
            EmailCopyToAddress,
            RegularStaffDiaryCheck,
            SyncReportTemplates,
            ctxGoEnabled,
            AllowAutoSignIn,
            OutingsBookAheadDays,
            FixedTemplatesPath,
            FixedMapCachePath, 
            AccountsCombineInvsAndCredits,
            AccountsQBTermsName,
            what3wordsApiKey,
            EmailFromName,
            EmailUseSharedInbox,
            AutoZoneProcedure,
            ctOfficeTenant,
            ctOfficeClId,
            UserSettings_AllowSignOut,
            UserSettings_AllowUpdateDOcuments,
            /// <summary>
            /// DiagMode, at 204, is the last member with a value of its own; every member after it
            /// has an explicit initializer naming an earlier setting.
            /// </summary>
            DiagMode,
            /// <summary>
            /// Names the invoicing program uses for settings above; each is that setting.
            /// </summary>
            SignInAuto = AllowAutoSignIn,
            /// <summary>
            /// Each alias holds the same number as its target, so converting such a value to text
            /// may give either name, and a switch cannot list an alias and its target as separate
            /// cases. EmailFrom (25), for instance, has four further names.
            /// </summary>
            CtxSyncFilesToWeb = SyncReportTemplates,
            ctxInvoiceAppChoice = AccountsApplication,
            Invoice_Accounts_Application = AccountsApplication,
            ctxDocMonthlyDate = AccountsUseLastDayOfMonth,
            Invoice_LastDayOfMonth = AccountsUseLastDayOfMonth,
            ctxCompleteBatch = AccountsCombineInvsAndCredits,
            Invoice_Combine_QB_Gls = AccountsCombineInvsAndCredits,
            ctxQbPaymentTerms1 = AccountsQBTermsName,
            Invoice_QB_NetTerms = AccountsQBTermsName,
            EmailAddress = EmailFrom,
            ctEmailAddress = EmailFrom,
            UserSenderAddress = EmailFrom,
            fromAddress = EmailFrom,
            copyAddress = EmailCopyToAddress,
            emailType = EmailHost,
            emailAccount = EmailUserName,
            emailKey = EmailPassword,
            ReplyTo = EmailFromName,
            /// <summary>
            /// This takes EmailUseSharedInbox's value, 198. A member appended after it without an
            /// initializer would get 199, the same as AutoZoneProcedure, so new settings need an
            /// explicit value or must go above the aliases.
            /// </summary>
            saveSharedMail = EmailUseSharedInbox
        }
        /// <summary>
        /// Values are explicit. ctxNoneSelected is -1, so an unassigned field reads as
        /// ctxPassengers (0) rather than none, and 19 is skipped between ctxPupilImport 18 and
        /// ctxModeling 20.
        /// </summary>
        public enum ctxWorkspaces
        {
            ctxNoneSelected = -1,
            ctxPassengers = 0,
            ctxOrganisations = 1,
            ctxPupils = 2,
            ctxSchools = 3,
            ctxDrivers = 4,
            ctxPAs = 5,
            ctxFurnitureDonors = 6,
            ctxFurnitureClients = 7,
            ctxDestinations = 8,
            ctxOperators = 9,
            ctxRuns = 10,
            ctxGeneralMap = 11,
            ctxExpress = 12,
            ctxNaptanStops = 13,
            telriNexSchedule = 14,
            ctxDaySchedule = 15,
            ctxVehicleDiary = 16,
            ctxTenderPlanner = 17,
            ctxPupilImport = 18,
            ctxModeling = 20,
            ctxScratchPad = 21,
            ctxSimplePassengerList = 22,
            ctxContractMan = 23,
            ctxVehicles = 24,
            ctxFrequency = 25,
            ctxInvoiceGen = 26,
            ctxPostTrip = 27,
            ctxQuickLook = 28,
            ctxVehDay=29,
            ctxTravelPasses=30,
            ctxSchedule=31,
            ctxOutings=32


        }

        /// <summary>
        /// rtStart is 0 and the others follow in list order up to rtSimplePoint 7.
        /// </summary>
        public enum rtPointType
        {
            rtStart,
            rtPickUp,
            rtDropOff,
            rtMultiPickUp,
            rtMultiDropOff,
            rtMixedMulti,
            rtEndPoint,
            rtSimplePoint
        }

    }
}

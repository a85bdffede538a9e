-- Destination recording database: the tables and columns BeldaVia reads or writes, every table
-- its truncate script names, and the seed rows the conversion needs.

CREATE TABLE [dbo].[Options] (
    [OptionKey] NVARCHAR(50) NOT NULL PRIMARY KEY,
    [OptionValue] NVARCHAR(255) NULL
)
GO
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_main_tab', 'yes')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_fees_tab', 'yes')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_relating_tab', 'yes')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_legals_tab', 'yes')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_ext_tab', 'no')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_assessor_tab', 'yes')
INSERT INTO [dbo].[Options] ([OptionKey], [OptionValue]) VALUES ('default_collateral_tab', 'no')
GO

CREATE TABLE [dbo].[Departments] (
    [DepartmentID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] NVARCHAR(50) NOT NULL
)
GO
INSERT INTO [dbo].[Departments] ([Name]) VALUES ('RECORDER')
INSERT INTO [dbo].[Departments] ([Name]) VALUES ('MARRIAGE')
GO

CREATE TABLE [dbo].[States] (
    [StateID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] NVARCHAR(50) NOT NULL,
    [Abbreviation] NVARCHAR(2) NOT NULL
)
GO
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('ALABAMA', 'AL')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('ALASKA', 'AK')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('ARIZONA', 'AZ')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('ARKANSAS', 'AR')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('CALIFORNIA', 'CA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('COLORADO', 'CO')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('CONNECTICUT', 'CT')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('DELAWARE', 'DE')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('DISTRICT OF COLUMBIA', 'DC')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('FLORIDA', 'FL')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('GEORGIA', 'GA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('HAWAII', 'HI')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('IDAHO', 'ID')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('ILLINOIS', 'IL')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('INDIANA', 'IN')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('IOWA', 'IA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('KANSAS', 'KS')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('KENTUCKY', 'KY')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('LOUISIANA', 'LA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MAINE', 'ME')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MARYLAND', 'MD')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MASSACHUSETTS', 'MA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MICHIGAN', 'MI')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MINNESOTA', 'MN')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MISSISSIPPI', 'MS')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MISSOURI', 'MO')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('MONTANA', 'MT')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEBRASKA', 'NE')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEVADA', 'NV')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEW HAMPSHIRE', 'NH')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEW JERSEY', 'NJ')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEW MEXICO', 'NM')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NEW YORK', 'NY')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NORTH CAROLINA', 'NC')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('NORTH DAKOTA', 'ND')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('OHIO', 'OH')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('OKLAHOMA', 'OK')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('OREGON', 'OR')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('PENNSYLVANIA', 'PA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('RHODE ISLAND', 'RI')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('SOUTH CAROLINA', 'SC')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('SOUTH DAKOTA', 'SD')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('TENNESSEE', 'TN')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('TEXAS', 'TX')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('UTAH', 'UT')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('VERMONT', 'VT')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('VIRGINIA', 'VA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('WASHINGTON', 'WA')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('WEST VIRGINIA', 'WV')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('WISCONSIN', 'WI')
INSERT INTO [dbo].[States] ([Name], [Abbreviation]) VALUES ('WYOMING', 'WY')
GO

CREATE TABLE [dbo].[Instruments] (
    [InstrumentID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] NVARCHAR(50) NOT NULL,
    [Code] NVARCHAR(30) NULL,
    [ShowMainTab] BIT NOT NULL DEFAULT 0,
    [ShowAssessorTab] BIT NOT NULL DEFAULT 0,
    [ShowRelatingTab] BIT NOT NULL DEFAULT 0,
    [ShowLegalsTab] BIT NOT NULL DEFAULT 0,
    [ShowExtendedTab] BIT NOT NULL DEFAULT 0,
    [ShowFeeTab] BIT NOT NULL DEFAULT 0,
    [ShowCollateralTab] BIT NOT NULL DEFAULT 0
)
GO
INSERT INTO [dbo].[Instruments] ([Name], [Code]) VALUES ('CONVERSION', 'CONVERSION')
GO

CREATE TABLE [dbo].[Subdivisions] (
    [SubdivisionID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] NVARCHAR(100) NOT NULL,
    [Code] NVARCHAR(20) NULL
)
GO

CREATE TABLE [dbo].[Customers] (
    [CustomerID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Name] NVARCHAR(50) NOT NULL,
    [Address1] NVARCHAR(50) NULL,
    [Address2] NVARCHAR(50) NULL,
    [City] NVARCHAR(50) NULL,
    [State] NVARCHAR(2) NULL,
    [Zip] NVARCHAR(10) NULL,
    [Phone] NVARCHAR(50) NULL,
    [Fax] NVARCHAR(50) NULL,
    [Email] NVARCHAR(100) NULL,
    [Credit] BIT NOT NULL DEFAULT 0,
    [Debit] BIT NOT NULL DEFAULT 0,
    [PrintReturnLabels] BIT NOT NULL DEFAULT 1,
    [ExternalID] NVARCHAR(20) NULL,
    [Contact] NVARCHAR(50) NULL,
    [Notes] NVARCHAR(MAX) NULL,
    [EmailReceipts] BIT NOT NULL DEFAULT 0,
    [SelectionName] NVARCHAR(120) NULL
)
GO

CREATE TABLE [dbo].[Receipts] (
    [ReceiptID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ReceiptNumber] NVARCHAR(20) NOT NULL,
    [ReceiptDateTime] DATETIME NOT NULL,
    [CreateDateTime] DATETIME NOT NULL,
    [Amount] DECIMAL(18,2) NOT NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[Documents] (
    [DocID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocNumber] NVARCHAR(20) NOT NULL,
    [DepartmentID] INT NOT NULL,
    [CustomerID] INT NOT NULL DEFAULT 0,
    [ReceiptID] INT NOT NULL DEFAULT 0,
    [DocumentDate] DATETIME NULL,
    [RecordDateTime] DATETIME NOT NULL,
    [ReceivedFrom] NVARCHAR(50) NULL,
    [ReturnTo] NVARCHAR(50) NULL,
    [ReturnAdd1] NVARCHAR(50) NULL,
    [ReturnAdd2] NVARCHAR(50) NULL,
    [ReturnCity] NVARCHAR(50) NULL,
    [ReturnState] NVARCHAR(2) NULL,
    [ReturnZip] NVARCHAR(10) NULL,
    [DateReturned] DATETIME NULL,
    [Pages] INT NOT NULL DEFAULT 0,
    [Notes] NVARCHAR(4096) NULL,
    [Consideration] DECIMAL(18,2) NULL,
    [UCCDesc] NVARCHAR(40) NULL,
    [ReleasedBy] NVARCHAR(20) NULL,
    [FileNumber] NVARCHAR(20) NULL,
    [TitleNumber] NVARCHAR(10) NULL,
    [CreateDateTime] DATETIME NOT NULL,
    [CreatorID] INT NOT NULL DEFAULT 1,
    [LastModDateTime] DATETIME NOT NULL,
    [LastModID] INT NOT NULL DEFAULT 1,
    [ValidatedDate] DATETIME NULL,
    [Paid] DECIMAL(18,2) NULL,
    [ExpirationDate] DATETIME NULL,
    [MortgageAmount] DECIMAL(18,2) NULL,
    [eRecorded] BIT NOT NULL DEFAULT 0,
    [ReturnToSelectionName] NVARCHAR(50) NULL,
    [Source] NVARCHAR(20) NULL,
    [ReturnMethod] NVARCHAR(20) NULL
)
GO

CREATE TABLE [dbo].[DocInstruments] (
    [DocInstrumentID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentID] INT NOT NULL,
    [InstrumentID] INT NOT NULL,
    [Book] NVARCHAR(30) NULL,
    [Page] NVARCHAR(10) NULL,
    [VolCert] NVARCHAR(10) NULL
)
GO

CREATE TABLE [dbo].[ConversionKey] (
    [ConversionKeyID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [DocumentID] NVARCHAR(50) NULL,
    [Department] NVARCHAR(50) NULL,
    [AttachmentID] NVARCHAR(50) NULL
)
GO

CREATE TABLE [dbo].[ConversionLog] (
    [ConversionLogID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL DEFAULT 0,
    [DocNumber] NVARCHAR(50) NULL,
    [ConversionSection] NVARCHAR(50) NULL,
    [OriginalValue] NVARCHAR(MAX) NULL,
    [NewValue] NVARCHAR(MAX) NULL,
    [Exception] NVARCHAR(MAX) NULL,
    [InnerException] NVARCHAR(MAX) NULL,
    [Comment] NVARCHAR(MAX) NULL,
    [Type] NVARCHAR(50) NULL,
    [LogDateTime] DATETIME NULL
)
GO

CREATE TABLE [dbo].[Legals] (
    [LegalID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [SubdivisionID] INT NOT NULL DEFAULT 0,
    [LegalSort] INT NOT NULL DEFAULT 1,
    [Block] NVARCHAR(20) NULL,
    [Lot] NVARCHAR(20) NULL,
    [Twp] NVARCHAR(10) NULL,
    [Range] NVARCHAR(10) NULL,
    [Section] NVARCHAR(10) NULL,
    [Custom1] NVARCHAR(50) NULL,
    [Legal] NVARCHAR(100) NULL,
    [Notes] NVARCHAR(MAX) NULL
)
GO

CREATE TABLE [dbo].[AssessorNumbers] (
    [AssessorNumberID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [AssessorNumber] NVARCHAR(30) NULL,
    [FromReceipt] BIT NOT NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[RelatedDocs] (
    [RelatedDocsID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [RelatedDocID] INT NOT NULL DEFAULT 0,
    [RelatedDocNumber] NVARCHAR(20) NULL,
    [RelatedBook] NVARCHAR(30) NULL,
    [RelatedPage] NVARCHAR(10) NULL
)
GO

CREATE TABLE [dbo].[Images] (
    [ImageID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [PageNumber] INT NOT NULL,
    [FileName] NVARCHAR(30) NOT NULL,
    [RelativePath] NVARCHAR(30) NOT NULL
)
GO

CREATE TABLE [dbo].[EventLog] (
    [EventLogID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [DocNumber] NVARCHAR(20) NULL,
    [EventType] INT NOT NULL,
    [UserID] INT NOT NULL,
    [EventDateTime] DATETIME NOT NULL
)
GO

CREATE TABLE [dbo].[ReceiptItems] (
    [ReceiptItemID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ReceiptID] INT NOT NULL,
    [DocID] INT NOT NULL,
    [InstrumentID] INT NOT NULL,
    [DepartmentID] INT NOT NULL,
    [Amount] DECIMAL(18,2) NOT NULL DEFAULT 0
)
GO

CREATE TABLE [dbo].[Transactions] (
    [TransactionID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ReceiptID] INT NOT NULL,
    [DocID] INT NOT NULL,
    [Amount] DECIMAL(18,2) NOT NULL DEFAULT 0,
    [TransactionDateTime] DATETIME NULL
)
GO

CREATE TABLE [dbo].[Titles] (
    [TitleID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [TitleNumber] NVARCHAR(10) NULL
)
GO

CREATE TABLE [dbo].[ConvReviewMissingDocsDB] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [DocNumber] NVARCHAR(20) NULL
)
GO

CREATE TABLE [dbo].[PrintQueue] (
    [PrintQueueID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO

CREATE TABLE [dbo].[PrintQueueItems] (
    [PrintQueueItemID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocumentID] INT NOT NULL,
    CONSTRAINT [FK_PrintQueueItems_Documents] FOREIGN KEY ([DocumentID]) REFERENCES [dbo].[Documents] ([DocID])
)
GO

-- Marriage licenses (MarriageLicenses, MarriageParties, MarriagePartyParents, MarriagePartyRaces, MarriageWitnesses)
CREATE TABLE [dbo].[MarriageLicenses] (
    [LicenseID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DocID] INT NOT NULL,
    [LicenseNumber] NVARCHAR(20) NOT NULL,
    [ApplicationDate] DATETIME NULL,
    [MarriageDate] DATETIME NULL,
    [RecordedDate] DATETIME NULL,
    [CeremonyType] NVARCHAR(50) NULL,
    [CeremonyCity] NVARCHAR(50) NULL,
    [CeremonyCounty] NVARCHAR(50) NULL,
    [PerformedBy] NVARCHAR(100) NULL,
    [Book] NVARCHAR(30) NULL,
    [Page] NVARCHAR(10) NULL
)
GO

CREATE TABLE [dbo].[MarriageParties] (
    [PartyID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LicenseID] INT NULL,
    [Type] INT NOT NULL,
    [FirstName] NVARCHAR(50) NULL,
    [MiddleName] NVARCHAR(50) NULL,
    [LastName] NVARCHAR(100) NULL,
    [Suffix] NVARCHAR(10) NULL,
    [MaidenName] NVARCHAR(50) NULL,
    [SSN] NVARCHAR(11) NULL,
    [DOB] DATETIME NULL,
    [Birthplace] NVARCHAR(100) NULL,
    [MarriageCount] INT NULL,
    [DateEnded] DATETIME NULL,
    [EndReason] NVARCHAR(50) NULL,
    [Race] NVARCHAR(50) NULL,
    [Street] NVARCHAR(100) NULL,
    [City] NVARCHAR(50) NULL,
    [State] NVARCHAR(2) NULL,
    [County] NVARCHAR(50) NULL,
    [College] NVARCHAR(20) NULL,
    [Education] NVARCHAR(20) NULL
)
GO

CREATE TABLE [dbo].[MarriagePartyParents] (
    [ParentID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PartyID] INT NOT NULL,
    [Type] NVARCHAR(10) NOT NULL,
    [Name] NVARCHAR(100) NOT NULL,
    [Birthplace] NVARCHAR(100) NULL
)
GO

CREATE TABLE [dbo].[MarriagePartyRaces] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO

CREATE TABLE [dbo].[MarriageWitnesses] (
    [WitnessID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LicenseID] INT NULL,
    [Type] INT NOT NULL,
    [Name] NVARCHAR(100) NOT NULL,
    [Street] NVARCHAR(100) NULL,
    [City] NVARCHAR(50) NULL,
    [State] NVARCHAR(2) NULL,
    [Zip] NVARCHAR(10) NULL,
    [Title] NVARCHAR(50) NULL
)
GO

-- Tables that only the truncate script names
CREATE TABLE [dbo].[AutoIndexEntryLocations] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[AutoIndexFieldEntries] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[AutoIndexPrompts] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[BirthAndDeath] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[BusinessRegistrationOwners] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[BusinessRegistrations] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[Checkouts] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[Collateral] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[ConcealedPistolLicenses] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[CustomFieldValues] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[DocClasses] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[DocumentCheckout] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[ePackageDocuments] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[ePackageDocumentTaxes] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[eRecording] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[EventLogReceiptDetails] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[Parties] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[PartyAddresses] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[PT55] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[ReceiptItemReturnTos] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[ReceiptInputs] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[RecordSyncQueue] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[TitlesEventLog] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[TitleLiens] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[TorrensCertificates] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[TorrensMemorials] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[TorrensTransfers] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO
CREATE TABLE [dbo].[UserPrints] (
    [ID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY
)
GO

-- Wizards, their pages and the process flows the pages and wizards run (read by spGetWizardsAndOptions
-- and ProcessFlowEngine).
CREATE TABLE Wizards (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(100) NOT NULL,
    EntityName nvarchar(100) NULL,
    FinishMode nvarchar(50) NOT NULL DEFAULT 'SaveEntity',
    FinishProcessFlowID bigint NULL,
    CancelProcessFlowID bigint NULL
)
GO
CREATE TABLE WizardPages (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    WizardID bigint NOT NULL,
    Sequence int NOT NULL,
    Code nvarchar(50) NOT NULL,
    Name nvarchar(100) NULL,
    Description nvarchar(400) NULL,
    Fields nvarchar(400) NULL
)
GO
CREATE TABLE WizardPageProcessFlows (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    WizardPageID bigint NOT NULL,
    FlowType nvarchar(50) NOT NULL,
    ProcessFlowID bigint NOT NULL
)
GO
CREATE TABLE ProcessFlows (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    Name nvarchar(100) NOT NULL
)
GO
CREATE TABLE ProcessFlowSteps (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    ProcessFlowID bigint NOT NULL,
    Sequence int NOT NULL,
    AssemblyName nvarchar(200) NOT NULL,
    TypeName nvarchar(200) NOT NULL
)
GO
CREATE TABLE ProcessFlowStepProperties (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    StepID bigint NOT NULL,
    Name nvarchar(100) NOT NULL,
    Value nvarchar(400) NULL
)
GO
-- A step's result that leads elsewhere than the next step (NextSequence 0 ends the flow).
CREATE TABLE ProcessFlowStepResults (
    ID bigint IDENTITY(1,1) PRIMARY KEY,
    StepID bigint NOT NULL,
    Result nvarchar(50) NOT NULL,
    NextSequence int NOT NULL
)
GO
INSERT INTO ProcessFlows (ID, Name) VALUES
    (1, 'Contact wizard finished'),
    (2, 'Name page help')
GO
INSERT INTO ProcessFlowSteps (ID, ProcessFlowID, Sequence, AssemblyName, TypeName) VALUES
    (1, 1, 1, 'Zallevia.Framework.GenericWizard', 'Zallevia.Framework.GenericWizard.SetWizardResult'),
    (2, 2, 1, 'Zallevia.Framework.GenericWizard', 'Zallevia.Framework.GenericWizard.SetWizardResult')
GO
INSERT INTO ProcessFlowStepProperties (StepID, Name, Value) VALUES
    (1, 'ResultCode', 'Finish Wizard'),
    (1, 'DisplayUserMessage', 'True'),
    (1, 'UserMessage', 'The new contact has been saved.'),
    (1, 'GoToPageCode', ''),
    (2, 'ResultCode', 'NoPageChange'),
    (2, 'DisplayUserMessage', 'True'),
    (2, 'UserMessage', 'Type the name and e-mail address of the new contact, then press Next.'),
    (2, 'GoToPageCode', '')
GO
INSERT INTO Wizards (ID, Name, EntityName, FinishMode, FinishProcessFlowID, CancelProcessFlowID) VALUES
    (1, 'New Contact Wizard', 'Contacts', 'SaveAndRunProcessFlow', 1, NULL)
GO
INSERT INTO WizardPages (ID, WizardID, Sequence, Code, Name, Description, Fields) VALUES
    (1, 1, 1, 'NAME', 'Name', 'Who is the new contact?', 'Name,Email'),
    (2, 1, 2, 'ADDRESS', 'Address', 'Where does the contact live?', 'City,PostalCode'),
    (3, 1, 3, 'CONFIRM', 'Confirm', 'Press Finish to save the contact.', '')
GO
INSERT INTO WizardPageProcessFlows (WizardPageID, FlowType, ProcessFlowID) VALUES
    (1, 'BeforeHelp', 2)
GO

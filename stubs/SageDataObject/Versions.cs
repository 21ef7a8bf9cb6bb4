// Stands in for the SageDataObject190 ... SageDataObject320 COM type libraries of Sage 50's
// Sage Data Objects: per version, thin types over the shared core (Core.cs). InvoiceType is
// left out where the program's own interop files declare it (240, 250, 280, 290); there
// InvoicePost.Type takes the enum's integer.
using SageDataObject.Core;

namespace SageDataObject190
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject220
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject230
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject240
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, int> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
}

namespace SageDataObject250
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, int> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
}

namespace SageDataObject260
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject270
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject280
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, int> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
}

namespace SageDataObject290
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, int> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
}

namespace SageDataObject300
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject310
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

namespace SageDataObject320
{
    public class SDOEngine : SdoEngine<Workspaces, SDOError> { }
    public class Workspaces : SdoWorkspaces<WorkSpace> { }
    public class WorkSpace : SdoWorkSpace<SalesRecord, SetupData, InvoicePost> { }
    public class SDOError : SdoError { }
    public class SalesRecord : SdoSalesRecord<Fields> { }
    public class SetupData : SdoSetupData<Fields> { }
    public class InvoicePost : SdoInvoicePost<Fields, InvoiceItems, InvoiceType> { }
    public class InvoiceItems : SdoInvoiceItems<InvoiceItem> { }
    public class InvoiceItem : SdoInvoiceItem<Fields> { }
    public class Fields : SdoFields<Field> { }
    public class Field : SdoField { }
    public enum InvoiceType { sdoProductInvoice, sdoServiceInvoice = 2, sdoProductCredit, sdoServiceCredit, sdoSalesInvoice = 264, sdoCreditNote = 279 }
}

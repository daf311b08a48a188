Imports System.Runtime.Serialization

' The clinic's data file keeps its entities in one namespace.
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.ClinicServicesDataModule")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.ErrorMessageController.Interface")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.ErrorMessageController.Interface.BusinessEntities")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.RiskController.Interface.BusinessEntities")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.SystemParameterController.Interface.BusinessEntities")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.Infrastructure.Interface")>
<Assembly: ContractNamespace("urn:talmebex", ClrNamespace:="TALMEBEX.Infrastructure.Interface.BusinessEntities")>

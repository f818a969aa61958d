using System;
using System.CodeDom.Compiler;
using System.Data;
using System.ServiceModel;

namespace GalmeTor.Core.it.galmetor.www
{
    [ServiceContract(ConfigurationName="it.galmetor.www.Service1Soap")]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public interface Service1Soap
    {
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/Test_PWD", ReplyAction="*")]
        string Test_PWD(string inputData, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/Test1_PWD", ReplyAction="*")]
        string Test1_PWD(string inputData, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Execute_Query", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        string GB_Execute_Query(string query, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Execute_Query_DS", ReplyAction="*")]
        DataSet GB_Execute_Query_DS(string query, string pwd, ref string retError);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Execute_View", ReplyAction="*")]
        string GB_Execute_View(string viewName, string whereCondition, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Execute_Scalar", ReplyAction="*")]
        object GB_Execute_Scalar(string query, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Execute_NoQuery", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        int GB_Execute_NoQuery(string query, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_InfoGeneraliPercorso", ReplyAction="*")]
        string GB_Get_FileInfo_InfoGeneraliPercorso(string percorso, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_LastWriteTime", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        string GB_Get_FileInfo_LastWriteTime(string nomeFile, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_LastAccessTime", ReplyAction="*")]
        string GB_Get_FileInfo_LastAccessTime(string nomeFile, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_FileSize", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        string GB_Get_FileInfo_FileSize(string nomeFile, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_DataUltimaModificaPercorso", ReplyAction="*")]
        string GB_Get_FileInfo_DataUltimaModificaPercorso(string percorso, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_ElencoFilePercorso", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        string GB_Get_FileInfo_ElencoFilePercorso(string percorso, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_ElencoCartellePercorso", ReplyAction="*")]
        string GB_Get_FileInfo_ElencoCartellePercorso(string percorso, string pwd);
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_ElencoSottoCartellePercorso", ReplyAction="*")]
        [XmlSerializerFormat(SupportFaults=true)]
        string GB_Get_FileInfo_ElencoSottoCartellePercorso(string percorso, string pwd);
        [XmlSerializerFormat(SupportFaults=true)]
        [OperationContract(Action="http://tempuri.org/GB_Get_FileInfo_IsReadOnly", ReplyAction="*")]
        bool GB_Get_FileInfo_IsReadOnly(string nomeFile, string pwd);
    }
}

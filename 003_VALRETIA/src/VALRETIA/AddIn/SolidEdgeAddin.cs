using System;
using System.Reflection;
using System.Runtime.InteropServices;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.AddIn
{
    /// <summary>
    /// Base of a Solid Edge add-in: Solid Edge calls ISolidEdgeAddIn, which hands on to the overridables.
    /// Tools wrap the Solid Edge application (or the add-in object, see MyAddin) with it to read its version.
    /// </summary>
    public class SolidEdgeAddin : ISolidEdgeAddIn
    {
        public SolidEdgeAddin()
        {
        }

        public SolidEdgeAddin(SolidEdgeFramework_VALRETIA.Application application)
        {
            SEApplication = application;
        }

        public SolidEdgeFramework_VALRETIA.Application SEApplication { get; protected set; }
        public SolidEdgeFramework_VALRETIA.AddIn SEAddInInstance { get; protected set; }

        /// <summary>The major version of Solid Edge, e.g. 224 of "224.0.5.12"; 0 without an application.</summary>
        public int SolidEdgeMainVersion => VersionPart(0);

        /// <summary>The maintenance pack, the third part of the version, e.g. 5 of "224.0.5.12".</summary>
        public int SolidEdgeMaintenancePack => VersionPart(2);

        private int VersionPart(int index)
        {
            string[] parts = (SEApplication?.Version ?? "").Split('.');
            return index < parts.Length && int.TryParse(parts[index], out int value) ? value : 0;
        }

        public void OnConnection(object Application, SeConnectMode ConnectMode, SolidEdgeFramework_VALRETIA.AddIn AddInInstance)
        {
            AddinOnConnection((SolidEdgeFramework_VALRETIA.Application)Application, ConnectMode, AddInInstance);
        }

        public void OnConnectToEnvironment(string EnvCatID, object pEnvironmentDispatch, bool bFirstTime)
        {
            AddinOnConnectToEnvironment((SolidEdgeFramework_VALRETIA.Environment)pEnvironmentDispatch, bFirstTime);
        }

        public void OnDisconnection(SeDisconnectMode DisconnectMode)
        {
            AddinOnDisconnection(DisconnectMode);
        }

        public virtual void AddinOnConnection(SolidEdgeFramework_VALRETIA.Application application, SeConnectMode ConnectMode,
            SolidEdgeFramework_VALRETIA.AddIn AddInInstance)
        {
            SEApplication = application;
            SEAddInInstance = AddInInstance;
        }

        public virtual void AddinOnConnectToEnvironment(SolidEdgeFramework_VALRETIA.Environment environment, bool firstTime)
        {
        }

        public virtual void AddinOnDisconnection(SeDisconnectMode DisconnectMode)
        {
        }

        /// <summary>The module handle of a loaded assembly file, handed to Solid Edge with the add-in's info.</summary>
        protected static int api_LoadLibrary(string fileName)
        {
            return unchecked((int)Marshal.GetHINSTANCE(Assembly.LoadFrom(fileName).ManifestModule).ToInt64());
        }
    }

    /// <summary>A tool's wrapper of the add-in object the host add-in hands it.</summary>
    public class MyAddin : SolidEdgeAddin
    {
        public MyAddin(SolidEdgeFramework_VALRETIA.AddIn addin)
            : base((SolidEdgeFramework_VALRETIA.Application)addin.Application)
        {
            SEAddInInstance = addin;
        }
    }
}

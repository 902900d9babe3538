// A stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.Runtime), for running this plug-in here: only the members it calls.
using System;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Host")]

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>The class AutoCAD creates and initializes when it loads the plug-in (NETLOAD).</summary>
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ExtensionApplicationAttribute : Attribute
    {
        public ExtensionApplicationAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }

    /// <summary>When an assembly names its command classes, only those are searched for commands.</summary>
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class CommandClassAttribute : Attribute
    {
        public CommandClassAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    public enum ErrorStatus { OK = 0, NullObjectId, InvalidInput, KeyNotFound, WasErased }

    public class Exception : System.Exception
    {
        public Exception(ErrorStatus errorStatus) : base("e" + errorStatus) { ErrorStatus = errorStatus; }
        public ErrorStatus ErrorStatus { get; }
    }
}

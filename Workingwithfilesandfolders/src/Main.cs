/*
 * Builds a workflow that prompts for an archive file, unzips it into a folder named after the
 * file, and sorts contract PDFs into a Contracts folder beside it. Main's constructor registers
 * the namespaces, assembly references and compiled-expression root that the Visual Basic text
 * expressions need, then hands GetImplementation to the runtime as the body factory.
 * GetImplementation declares the workflow variables on one outer Sequence, so every step reads and
 * writes the same values. The steps run in a fixed order: select file, read its info, derive
 * paths, extract, ensure Contracts exists, move matching PDFs, delete the extraction folder. Init
 * tags each activity with an id string in IdRefDictionary as the tree is built.
 */
using Microsoft.VisualBasic.Activities;
using System;
using System.Activities;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.IO;
using UiPath.Core;

using Working_with_files_and_folders.CompiledExpressions;

namespace Working_with_files_and_folders
{
    /// <summary>
    /// Browsable and Category let a designer list this activity under the "Working with files and
    /// folders" group.
    /// </summary>
    [System.ComponentModel.BrowsableAttribute(true)]
    [System.ComponentModel.CategoryAttribute("Working with files and folders")]
    public class Main : System.Activities.Activity
    {
        /// <summary>
        /// The body below declares its own ExtractedFolderPath string variable and computes it from
        /// the selected file, so the expressions shown never read this argument.
        /// </summary>
        [System.ComponentModel.CategoryAttribute("Input")]
        public System.Activities.InArgument<System.IO.DirectoryInfo> ExtractedFolderPath { get; set; }
        
        /// <summary>
        /// The constructor assigns Implementation as a delegate rather than building the tree here,
        /// so the later IdRefDictionary assignment still happens before any Init call can run.
        /// </summary>
        public Main()
        {
            // An unspecified EvaluationOrder leaves ordering to the runtime; with a null expression the
            // argument is unbound unless a caller supplies it.
            this.ExtractedFolderPath = new InArgument<System.IO.DirectoryInfo>() { 
                Expression = null, EvaluationOrder = Argument.UnspecifiedEvaluationOrder
            };
            // These namespaces are the imports visible to the Visual Basic expression strings,
            // which is why a bare type name such as FileInfo can resolve in them; removing one can
            // break any expression that relies on it.
            global::System.Activities.Expressions.TextExpression.SetNamespacesForImplementation(this, new System.Collections.Generic.List<string>{
                    "System.Activities",
                    "System.Activities.Statements",
                    "System.Activities.Expressions",
                    "System.Activities.Validation",
                    "System.Activities.XamlIntegration",
                    "Microsoft.VisualBasic",
                    "Microsoft.VisualBasic.Activities",
                    "System",
                    "System.Collections",
                    "System.Collections.Generic",
                    "System.Data",
                    "System.Diagnostics",
                    "System.Drawing",
                    "System.IO",
                    "System.Linq",
                    "System.Net.Mail",
                    "System.Xml",
                    "System.Xml.Linq",
                    "UiPath.Core",
                    "UiPath.Core.Activities",
                    "System.Windows.Markup",
                    "GlobalVariablesNamespace",
                    "GlobalConstantsNamespace",
                    "UiPath.Platform.ResourceHandling",
                    "UiPath.Activities.System.Encode",
                    "System.Runtime.Serialization",
                    "UiPath.Activities.System.Compression.Workflow",
                    "UiPath.Shared.Activities",
                    "System.Collections.ObjectModel",
                    "UiPath.Shared.Activities.Business",
                    "System.Reflection",
                    "System.ComponentModel"
                });
            // Assembly references that the expression strings are resolved against; the activity
            // types used below come from UiPath.System.Activities and related assemblies in this
            // list.
            global::System.Activities.Expressions.TextExpression.SetReferencesForImplementation(this, new System.Collections.Generic.List<global::System.Activities.Expressions.AssemblyReference>{
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("Microsoft.VisualBasic") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("mscorlib") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Data") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Drawing") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Core") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Xml") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Xml.Linq") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("PresentationFramework") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("WindowsBase") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("PresentationCore") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Xaml") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.System.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.UiAutomation.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Data.DataSetExtensions") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Studio.Constants") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Platform") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Private.ServiceModel") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Runtime.Serialization.Formatters") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Private.CoreLib") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Private.DataContractSerialization") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Runtime.Serialization.Primitives") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Excel.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Mail.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Testing.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.OCR.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.UIAutomationCore") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.ObjectModel") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.UIAutomationNext.Activities") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Reflection.DispatchProxy") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Reflection.TypeExtensions") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Reflection.Metadata") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.Workflow") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("NPOI") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Memory.Data") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.ComponentModel.TypeConverter") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Console") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Configuration.ConfigurationManager") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Security.Permissions") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.ComponentModel") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Memory") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.Private.Uri") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.ComponentModel.EventBasedAsync") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("Microsoft.Win32.Primitives") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("System.ComponentModel.Primitives") },
                    new System.Activities.Expressions.AssemblyReference() { AssemblyName = new System.Reflection.AssemblyName("UiPath.System.Activities.Design") }
                });
            // Implementation is a Func<Activity>, so the runtime calls GetImplementation when it
            // needs the body, not at construction time.
            this.Implementation = GetImplementation;
            // Registers Main_Expressions, built over this instance, as the compiled-expression
            // root for the implementation, so the Visual Basic strings in the body are evaluated
            // through that root rather than compiled when the workflow runs.
            System.Activities.Expressions.CompiledExpressionInvoker.SetCompiledExpressionRootForImplementation(this, new CompiledExpressions.Main_Expressions(this));
            // Must be set before GetImplementation runs, because every Init call adds to it and
            // would throw a NullReferenceException on a null dictionary.
            IdRefDictionary = new System.Collections.Generic.Dictionary<object, string>();
        }
        
        /// <summary>
        /// Returns a new activity tree each time it is called, with every node registered through
        /// Init; calling it again adds new entries to IdRefDictionary rather than replacing the old
        /// ones.
        /// </summary>
        private System.Activities.Activity GetImplementation()
        {
            // Full path of the file chosen in the SelectFile dialog; it feeds GetFileInfoX and is
            // also the archive passed to ExtractFiles.
            var inputFilePath = new System.Activities.Variable<string>
            {
                Name = "InputFilePath", 
                Modifiers = VariableModifiers.None
            };
            // FileInfo for the selected file, whose Directory, Name and Extension drive the
            // derived folder paths.
            var inputFileInfo = new System.Activities.Variable<System.IO.FileInfo>
            {
                Name = "InputFileInfo", 
                Modifiers = VariableModifiers.None
            };
            // Parent directory of the selected file, the base for both the extraction folder and
            // the Contracts folder.
            var inputFolderPath = new System.Activities.Variable<string>
            {
                Name = "InputFolderPath", 
                Modifiers = VariableModifiers.None
            };
            // Local variable that shares its name with the ExtractedFolderPath argument; the
            // expressions in the body bind to this variable, which is filled by the second assign
            // operation.
            var extractedFolderPath = new System.Activities.Variable<string>
            {
                Name = "ExtractedFolderPath", 
                Modifiers = VariableModifiers.None
            };
            // Destination for matched contract files, a Contracts subfolder next to the selected
            // file.
            var contractsFolderPath = new System.Activities.Variable<string>
            {
                Name = "ContractsFolderPath", 
                Modifiers = VariableModifiers.None
            };
            var invoicesFolderPath = new System.Activities.Variable<string>
            {
                Name = "InvoicesFolderPath", 
                Modifiers = VariableModifiers.None
            };
            var processedFolderPath = new System.Activities.Variable<string>
            {
                Name = "ProcessedFolderPath", 
                Modifiers = VariableModifiers.None
            };
            // Holds the FolderExistsX result so the following If can create the Contracts folder
            // only when it is missing.
            var folderExists = new System.Activities.Variable<bool>
            {
                Name = "FolderExists", 
                Modifiers = VariableModifiers.None
            };
            return Init(new System.Activities.Statements.Sequence
            {
                Variables = {inputFilePath, inputFileInfo, inputFolderPath, extractedFolderPath, contractsFolderPath, invoicesFolderPath, processedFolderPath, folderExists}, 
                Activities = 
                {
                    Init(new UiPath.Core.Activities.SelectFile
                    {
                        DisplayName = "Browse For Input File", 
                        Filter = "All files (*.*)|*.*", 
                        SelectedFile = new System.Activities.OutArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.String>
                    {ExpressionText = "InputFilePath", DisplayName = "VisualBasicReference<String>"})
                    }, "SelectFile_1"), 
                    Init(new UiPath.Core.Activities.GetFileInfoX
                    {
                        DisplayName = "Get Documents File Info", 
                        FilePath = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("InputFilePath")), 
                        Output = new System.Activities.OutArgument<System.IO.FileInfo>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.IO.FileInfo>
                    {ExpressionText = "InputFileInfo", DisplayName = "VisualBasicReference<FileInfo>"})
                    }, "GetFileInfoX_1"), 
                    Init(new UiPath.Core.Activities.MultipleAssign
                    {
                        DisplayName = "Multiple Assign Folder Paths", 
                        AssignOperations = new System.Collections.Generic.List<UiPath.Core.Activities.AssignOperation>
                        {
                            Init(new UiPath.Core.Activities.AssignOperation
                            {
                                To = new System.Activities.OutArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.String>
                    {ExpressionText = "InputFolderPath", DisplayName = "VisualBasicReference<String>"}), 
                                Value = new System.Activities.InArgument<System.String>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("InputFileInfo.Directory.ToString")), 
                                DisplayName = null
                            }, "AssignOperation_1"), 
                            Init(new UiPath.Core.Activities.AssignOperation
                            {
                                To = new System.Activities.OutArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.String>
                    {ExpressionText = "ExtractedFolderPath", DisplayName = "VisualBasicReference<String>"}), 
                                Value = new System.Activities.InArgument<System.String>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("InputFolderPath + \"\\\" + InputFileInfo.Name.Substring(0, InputFileInfo.Name.Length-InputFileInfo.Extension.ToString.Length)")), 
                                DisplayName = null
                            }, "AssignOperation_2"), 
                            Init(new UiPath.Core.Activities.AssignOperation
                            {
                                To = new System.Activities.OutArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.String>
                    {ExpressionText = "ContractsFolderPath", DisplayName = "VisualBasicReference<String>"}), 
                                Value = new System.Activities.InArgument<System.String>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("InputFolderPath + \"\\Contracts\"")), 
                                DisplayName = null
                            }, "AssignOperation_3")
                        }
                    }, "MultipleAssign_1"), 
                    Init(new UiPath.Activities.System.Compression.Workflow.ExtractFiles
                    {
                        Content = null, DestinationFolderInfo = null, File = null, Password = null, CodePage = UiPath.Activities.System.Encode.CodePages.Default, DestinationFolder = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ExtractedFolderPath")), 
                        DisplayName = "Unzip Input File", 
                        ExtractToADedicatedFolder = false, 
                        FileToExtract = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("InputFilePath")), 
                        SkipUnsupportedFiles = false
                    }, "ExtractFiles_2"), 
                    Init(new UiPath.Core.Activities.FolderExistsX
                    {
                        DisplayName = "Contracts Folder Exists", 
                        Exists = new System.Activities.OutArgument<bool>(new Microsoft.VisualBasic.Activities.VisualBasicReference<System.Boolean>
                    {ExpressionText = "FolderExists", DisplayName = "VisualBasicReference<Boolean>"}), 
                        Path = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ContractsFolderPath"))
                    }, "FolderExistsX_1"), 
                    Init(new System.Activities.Statements.If
                    {
                        Condition = new System.Activities.InArgument<bool>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.Boolean>("Not FolderExists")), 
                        DisplayName = "If Contracts Folder Does Not Exist", 
                        Then = Init(new UiPath.Core.Activities.CreateDirectory
                    {
                        ContinueOnError = null, Output = null, 
                        DisplayName = "Create Contracts Folder", 
                        Path = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ContractsFolderPath"))
                    }, "CreateDirectory_4")
                    }, "If_3"), 
                    Init(new UiPath.Core.Activities.ForEachFileX
                    {
                        DisplayName = "For Each File in Company Folder", 
                        Filter = new System.Activities.InArgument<string>(new System.Activities.Expressions.Literal<System.String>
                    {Value = "*.pdf", DisplayName = "Literal<String>"}), 
                        Folder = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ExtractedFolderPath")), 
                        IncludeSubDirectories = true, 
                        OrderBy = UiPath.Core.Activities.ForEachFileOrderByOptions.None, 
                        SkipFolderWithoutPermission = false, 
                        Body = new System.Activities.ActivityAction<System.IO.FileInfo, System.Int32>
                    {
                        Argument1 = new System.Activities.DelegateInArgument<System.IO.FileInfo>
                    { Name = "CurrentFile" }, 
                        Argument2 = new System.Activities.DelegateInArgument<System.Int32>
                    { Name = "CurrentIndex" }, 
                        Handler = Init(new System.Activities.Statements.If
                    {
                        Condition = new System.Activities.InArgument<bool>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.Boolean>("CurrentFile.Name.Contains(\"Contract\")")), 
                        DisplayName = "If", 
                        Then = Init(new System.Activities.Statements.Sequence
                    {
                        Activities = 
                        {
                            Init(new UiPath.Core.Activities.RenameFileX
                    {
                        DisplayName = "Rename and Move Contract File", 
                        FilePath = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("CurrentFile.FullName")), 
                        KeepExtension = false, 
                        NewName = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ContractsFolderPath + \"\\\" + CurrentFile.Directory.Name + \" \" + CurrentFile.Name"))
                    }, "RenameFileX_3")
                        }, 
                        DisplayName = "Sequence"
                    }, "Sequence_20")
                    }, "If_8"), 
                        DisplayName = "ActivityAction`2"
                    }
                    }, "ForEachFileX_2"),
                    Init(new UiPath.Core.Activities.DeleteFolderX
                {
                    DisplayName = "Delete Extracted Folder", 
                    Path = new System.Activities.InArgument<string>(new Microsoft.VisualBasic.Activities.VisualBasicValue<System.String>("ExtractedFolderPath")), 
                    Recursive = new System.Activities.InArgument<bool>(new System.Activities.Expressions.Literal<System.Boolean>
                {Value = true, DisplayName = "Literal<Boolean>"})
                }, "DeleteFolderX_2")
                }, 
                DisplayName = "Extract, Rename and Sort Invoices and Contracts"
            }, "Sequence_1");
        }
        
        /// <summary>
        /// Maps each activity node created in GetImplementation to its id string, for example the
        /// outer Sequence to "Sequence_1"; nodes are the keys, so the same node cannot be
        /// registered twice.
        /// </summary>
        internal Dictionary<object, string> IdRefDictionary { get; set; }
        
        /// <summary>
        /// Returns node unchanged after recording it, so Init can wrap an object initializer inline
        /// wherever an activity is expected in the tree.
        /// </summary>
        private T Init<T>(T node, string idRef)
        {
            // Dictionary.Add throws ArgumentException if this node is already a key, so each node
            // object must pass through Init only once; different nodes may share an id string
            // because ids are values, not keys.
            IdRefDictionary.Add(node, idRef);
            // Returning the same node keeps the static type T, so for example Init(new If{...},
            // "If_3") can still be assigned to an Activity property without a cast.
            return node;
        }
    }
}

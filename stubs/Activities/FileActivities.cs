// Stand-in for the package of file activities that Main.cs uses: each activity does its real work with
// System.IO and System.IO.Compression, with only the members that Main sets. The file dialog of SelectFile
// is a prompt on the console here.
using System;
using System.Activities;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace UiPath.Core.Activities
{
    internal static class WindowsPath
    {
        /// <summary>The workflow joins paths with "\", as on its Windows host; here that is the directory separator.</summary>
        internal static string Local(string path) => path.Replace('\\', System.IO.Path.DirectorySeparatorChar);
    }

    public enum ForEachFileOrderByOptions { None }

    public sealed class SelectFile : Activity
    {
        public string Filter { get; set; }
        public OutArgument<string> SelectedFile { get; set; }

        /// <summary>Reads the path from the console; an empty line or the end of input is a cancelled dialog.</summary>
        internal override void Execute(ActivityContext context)
        {
            Console.Write(DisplayName + ": ");
            SelectedFile.Set(context, Console.ReadLine() ?? "");
        }
    }

    public sealed class GetFileInfoX : Activity
    {
        public InArgument<string> FilePath { get; set; }
        public OutArgument<FileInfo> Output { get; set; }

        internal override void Execute(ActivityContext context) =>
            Output.Set(context, new FileInfo(WindowsPath.Local(FilePath.Get(context))));
    }

    public sealed class AssignOperation
    {
        public OutArgument To { get; set; }
        public InArgument Value { get; set; }
        public string DisplayName { get; set; }
    }

    public sealed class MultipleAssign : Activity
    {
        public List<AssignOperation> AssignOperations { get; set; }

        internal override void Execute(ActivityContext context)
        {
            foreach (var operation in AssignOperations) operation.To.Set(context, operation.Value.Get(context));
        }
    }

    public sealed class FolderExistsX : Activity
    {
        public InArgument<string> Path { get; set; }
        public OutArgument<bool> Exists { get; set; }

        internal override void Execute(ActivityContext context) =>
            Exists.Set(context, Directory.Exists(WindowsPath.Local(Path.Get(context))));
    }

    public sealed class CreateDirectory : Activity
    {
        public InArgument<string> Path { get; set; }
        public InArgument<bool> ContinueOnError { get; set; }
        public OutArgument<DirectoryInfo> Output { get; set; }

        internal override void Execute(ActivityContext context) => Directory.CreateDirectory(WindowsPath.Local(Path.Get(context)));
    }

    public sealed class ForEachFileX : Activity
    {
        public InArgument<string> Folder { get; set; }
        public InArgument<string> Filter { get; set; }
        public bool IncludeSubDirectories { get; set; }
        public ForEachFileOrderByOptions OrderBy { get; set; }
        public bool SkipFolderWithoutPermission { get; set; }
        public ActivityAction<FileInfo, int> Body { get; set; }

        /// <summary>Takes the list before the first Body runs, since the Body may move files away; the index counts from 0.</summary>
        internal override void Execute(ActivityContext context)
        {
            var options = new EnumerationOptions { MatchCasing = MatchCasing.CaseInsensitive, RecurseSubdirectories = IncludeSubDirectories };
            var files = new DirectoryInfo(WindowsPath.Local(Folder.Get(context))).GetFiles(Filter.Get(context), options);
            for (int index = 0; index < files.Length; index++) Body.Invoke(context, files[index], index);
        }
    }

    public sealed class RenameFileX : Activity
    {
        public InArgument<string> FilePath { get; set; }
        public InArgument<string> NewName { get; set; }
        public bool KeepExtension { get; set; }

        /// <summary>A bare new name stays in the file's folder; a whole path moves the file there.</summary>
        internal override void Execute(ActivityContext context)
        {
            var file = new FileInfo(WindowsPath.Local(FilePath.Get(context)));
            var newName = WindowsPath.Local(NewName.Get(context)) + (KeepExtension ? file.Extension : "");
            file.MoveTo(System.IO.Path.Combine(file.DirectoryName, newName));
        }
    }

    public sealed class DeleteFolderX : Activity
    {
        public InArgument<string> Path { get; set; }
        public InArgument<bool> Recursive { get; set; }

        internal override void Execute(ActivityContext context) =>
            Directory.Delete(WindowsPath.Local(Path.Get(context)), Recursive.Get(context));
    }
}

namespace UiPath.Activities.System.Encode
{
    public enum CodePages { Default }
}

namespace UiPath.Activities.System.Compression.Workflow
{
    using global::System.Activities;
    using global::System.IO.Compression;
    using UiPath.Activities.System.Encode;
    using UiPath.Core.Activities;

    public sealed class ExtractFiles : Activity
    {
        public InArgument<string> FileToExtract { get; set; }
        public InArgument<string> DestinationFolder { get; set; }
        public InArgument Content { get; set; }
        public InArgument File { get; set; }
        public InArgument DestinationFolderInfo { get; set; }
        public InArgument<string> Password { get; set; }
        public CodePages CodePage { get; set; }
        public bool ExtractToADedicatedFolder { get; set; }
        public bool SkipUnsupportedFiles { get; set; }

        internal override void Execute(ActivityContext context) =>
            ZipFile.ExtractToDirectory(WindowsPath.Local(FileToExtract.Get(context)), WindowsPath.Local(DestinationFolder.Get(context)));
    }
}

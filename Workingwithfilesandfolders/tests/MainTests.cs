/*
 * Checks the workflow Main from end to end. Each test builds a five-entry zip in its own temporary
 * folder, passes the zip's path to Main on the console, and reads what ends up in Contracts. Each
 * entry holds its own path as text.
 */
using System;
using System.Activities;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;

namespace Working_with_files_and_folders.Tests
{
    public class MainTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so every test gets its own fresh folder, and
        /// Dispose deletes it with everything in it.
        /// </summary>
        private readonly string folder = Directory.CreateTempSubdirectory().FullName;

        public void Dispose() => Directory.Delete(folder, true);

        /// <summary>Makes Documents.zip, runs Main on it as the robot does, and gives the names in Contracts.</summary>
        private string[] RunOnZip()
        {
            var zip = Path.Combine(folder, "Documents.zip");
            using (var archive = ZipFile.Open(zip, ZipArchiveMode.Create))
                foreach (var entry in new[] { "Acme/Acme Contract.pdf", "Acme/Acme Invoice.pdf", "Globex/Contract 7.pdf", "Globex/Archive/Contract 2019.pdf", "Globex/Contract notes.txt" })
                    using (var writer = new StreamWriter(archive.CreateEntry(entry).Open())) writer.Write(entry);
            // Main reads the zip path as one console line, so the newline ends it.
            Console.SetIn(new StringReader(zip + Environment.NewLine));

            WorkflowInvoker.Invoke(new Main());

            Assert.False(Directory.Exists(Path.Combine(folder, "Documents")));
            // The nested entry is expected to take the name of its nearest folder, Archive, not
            // Globex, while the invoice and the .txt entry stay out.
            Assert.Equal("Globex/Archive/Contract 2019.pdf", File.ReadAllText(Path.Combine(folder, "Contracts", "Archive Contract 2019.pdf")));
            return Directory.GetFiles(Path.Combine(folder, "Contracts")).Select(Path.GetFileName).Order(StringComparer.Ordinal).ToArray();
        }

        [Fact]
        public void MovesEachContractPdfIntoContractsNamedAfterItsFolder()
        {
            Assert.Equal(new[] { "Acme Acme Contract.pdf", "Archive Contract 2019.pdf", "Globex Contract 7.pdf" }, RunOnZip());
        }

        [Fact]
        public void KeepsWhatAnExistingContractsFolderHolds()
        {
            // Contracts already holds Old.pdf before Main runs, and that file must remain.
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(folder, "Contracts")).FullName, "Old.pdf"), "old");
            Assert.Equal(new[] { "Acme Acme Contract.pdf", "Archive Contract 2019.pdf", "Globex Contract 7.pdf", "Old.pdf" }, RunOnZip());
        }
    }
}

/*
 * Tests the GB assembly resolver and one reflection helper. The first test saves an empty dynamic
 * assembly into the lib folder, links it under its backslash name, and then resolves it by full
 * display name. The other two check that names containing "Resources" give null, and that a name
 * with no file writes AssemblyLoadFailed.txt and rethrows.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Reflection.Emit;
using Xunit;

namespace GalmeTor.Core.Tests
{
    public class AssemblyLoaderTests
    {
        // C:\gb\Lib is, with MONO_IOMAP=all, the folder C:/gb/Lib under the current folder.
        private const string LibFolder = "C:/gb/Lib/";

        [Fact]
        public void LoadsTheAssemblyFromTheGbLibFolder()
        {
            Directory.CreateDirectory(LibFolder);
            // Save mode with LibFolder as the directory makes the later Save call write
            // GbLibProbe.dll into that folder.
            var probe = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("GbLibProbe"), AssemblyBuilderAccess.Save, LibFolder);
            probe.DefineDynamicModule("GbLibProbe.dll", "GbLibProbe.dll");
            probe.Save("GbLibProbe.dll");
            // Mono's loader takes the path as it is written: the layout gives the file its Windows
            // name too, as a Windows disk would.
            Process.Start("ln", "-sf C:/gb/Lib/GbLibProbe.dll \"C:\\gb\\Lib\\GbLibProbe.dll\"").WaitForExit();

            // Only the display name is given; the sender is null, so the resolver must work from
            // the name alone.
            var loaded = GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler(null, new ResolveEventArgs("GbLibProbe, Version=1.0.0.0, Culture=neutral"));

            // Only the simple name is compared, so the Version in the request does not need to
            // match the emitted assembly.
            Assert.Equal("GbLibProbe", loaded.GetName().Name);
        }

        [Fact]
        public void DeclinesResourceAssembliesWhateverTheCase()
        {
            Assert.Null(GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler(null, new ResolveEventArgs("App.Resources, Culture=it")));
            Assert.Null(GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler(null, new ResolveEventArgs("GbResourcesPack")));
        }

        [Fact]
        public void AFailedLoadWritesTheFailureFileAndRethrows()
        {
            Directory.CreateDirectory(LibFolder);

            // ThrowsAny also accepts IOException subclasses, so a FileNotFoundException from the
            // load still passes.
            Assert.ThrowsAny<IOException>(() => GBAssemblyLoader.GBAssemblyLoader.GBResolveEventHandler(null, new ResolveEventArgs("Missing.Assembly, Version=2.0.0.0")));

            // The failure file starts with "Assembly name:=" followed by the full requested name,
            // version included.
            Assert.StartsWith("Assembly name:=Missing.Assembly, Version=2.0.0.0", File.ReadAllText(LibFolder + "AssemblyLoadFailed.txt"));
        }
    }

    public class UtilityTests
    {
        [Fact]
        public void GetPropValueReadsAPropertyByName()
        {
            var dati = new ObjectModel.DatiGlobali { Ditta = "D01", Anno = 2026 };

            Assert.Equal("D01", Utility.GetPropValue(dati, "Ditta"));
            // Anno is a short, so the boxed value is a short; comparing it with a plain int 2026
            // would fail.
            Assert.Equal((short)2026, Utility.GetPropValue(dati, "Anno"));
            // An unknown property name shows up as a NullReferenceException, not as a null result.
            Assert.Throws<NullReferenceException>(() => Utility.GetPropValue(dati, "Nessuna"));
        }
    }
}

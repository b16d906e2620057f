using System;
using System.IO;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using Xunit;

namespace Compilers.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class CompilerFactoryTests
    {
        static IObjectFactory Objects()
        {
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(CompilerFactoryTests).Assembly.Location), "Data"));
            return FactoryRepository.GetFactory<IObjectFactory>();
        }

        static IAppObjectCompiler CompilerFor(IAppObject obj)
        {
            return FactoryRepository.GetFactory<ICompilerFactory>().CreateAppObjectCompiler(obj);
        }

        [Fact]
        public void ANativeObjectCompilesToItsCdbRecordAndNativeTypesShareOneCompiler()
        {
            IAppObject pid = Objects().CreateAppObject("O_PID_ID");
            IAppObjectCompiler compiler = CompilerFor(pid);

            // CDB size, FwID high byte first, then the inputs and attributes at 3 + their offsets.
            string hex = compiler.GetHexStream(pid);
            Assert.Equal(pid.FwDimension.CDB * 2, hex.Length);
            Assert.StartsWith(pid.FwDimension.CDB.ToString("X2") + "001E", hex);

            Assert.Same(compiler, CompilerFor(Objects().CreateAppObject("O_AND_ID")));
            Assert.NotSame(compiler, CompilerFor(Objects().CreatePLCObject(ePLCType.PLC_IL)));
        }

        [Fact]
        public void APlcObjectCompilesItsSourceAndAWrongLineReportsTheError()
        {
            IObjectFactory factory = Objects();
            IPLCObject plc = factory.CreatePLCObject(ePLCType.PLC_IL);
            IAppObjectCompiler compiler = CompilerFor(plc);
            plc.Key = "P1";

            factory.UpdatePLCObject(plc, Plc("START\tPUTD\tOut1\r\n\tEND\tSTART\r\n"));
            string hex = compiler.GetHexStream(plc);
            // Header (FwID high byte first) and, last, the PLC code: PUTD 00, END back to the start.
            Assert.Equal(plc.FwID.ToString("X4"), hex.Substring(2, 4));
            Assert.EndsWith("40004800", hex);
            Assert.Equal(4, plc.VariableFwDimension.CDB);

            factory.UpdatePLCObject(plc, Plc("START\tFOO\tIn1\r\n\tEND\tSTART\r\n"));
            Exception error = Assert.ThrowsAny<Exception>(() => compiler.GetHexStream(plc));
            Assert.NotEqual("", error.Message);
        }

        static XmlElement Plc(string source)
        {
            XmlDocument doc = new XmlDocument();
            // The source travels as hex-encoded ASCII, as the application files hold it.
            string hex = BitConverter.ToString(System.Text.Encoding.ASCII.GetBytes(source)).Replace("-", "");
            doc.LoadXml("<O_PLC_ID><PLC_Extensions><Environment>2</Environment><TextData>" + hex + "</TextData>" +
                "<Inputs /><Outputs /><Internals /></PLC_Extensions></O_PLC_ID>");
            return doc.DocumentElement;
        }
    }
}

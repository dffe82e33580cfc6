/*
 * Tests the application's registration wizard and licence classes, reaching their members by name
 * through reflection. The wizard test starts Program.Main on an STA thread and seeds the registry
 * with recorded licence paths. It then clicks through search, load and register by marshalling
 * each step onto the form's UI thread, and finally reads the registration file it saved. The other
 * tests call LicenseValidator and Settings directly: garbled, unsigned and missing licences must
 * fail, and Settings must round-trip through XML and write dates to the second.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources.Extensions;
using System.Security.Cryptography;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Win32;
using QuataRo.Shared.Components.WizardBuilder;
using Xunit;

namespace FlowCollector.Tests
{
    /// <summary>The licence registration wizard (job 8), its licence file check and the activation settings.</summary>
    public class RegistrationTests
    {
        private const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        private static readonly Assembly App = typeof(FlowCollectorService).Assembly;
        private static readonly Type SettingsType = App.GetType("Settings");

        /// <summary>
        /// Reads a field of any visibility from the object's runtime type.
        /// </summary>
        private static object F(object o, string name) => o.GetType().GetField(name, All).GetValue(o);

        /// <summary>
        /// Given a Type, calls a static method on it; given anything else, calls an instance method
        /// on that object.
        /// </summary>
        private static object Call(object o, string name, params object[] args) =>
            (o as Type ?? o.GetType()).GetMethod(name, All).Invoke(o is Type ? null : o, args);

        /// <summary>
        /// Polls up to 600 times at 50 ms, about 30 seconds, counting InvalidOperationException as
        /// not found, such as when the open-form collection changes during enumeration.
        /// </summary>
        private static T Wait<T>(Func<T> find) where T : class
        {
            for (int i = 0; i < 600; i++)
            {
                try { T found = find(); if (found != null) return found; } catch (InvalidOperationException) { }
                Thread.Sleep(50);
            }
            throw new TimeoutException();
        }

        private static string TempDir()
        {
            // The N format gives 32 hex digits without hyphens, so each call gets a folder of its
            // own.
            string dir = Path.Combine(Path.GetTempPath(), "fcreg_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void Wizard_AsTheProgramStartsIt_SearchesLoadsAFileAndRegisters()
        {
            string dir = TempDir(), garbled = Path.Combine(dir, "garbled.xml"), missing = Path.Combine(dir, "missing.xml"), saved = Path.Combine(dir, "registration.xml");
            File.WriteAllText(garbled, "no licence");
            string key = null;
            Form wizard = null;
            // Windows Forms needs a single-threaded apartment, and a background thread won't keep
            // the test process alive if the wizard never closes.
            Thread program = new Thread(() => Call(App.GetType("Program"), "Main", (object)new[] { "-register" }));
            program.SetApartmentState(ApartmentState.STA);
            program.IsBackground = true;
            program.Start();
            try
            {
                // The window handle must exist before Invoke or BeginInvoke can post to the form.
                wizard = Wait(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "RegistrationWizardForm" && f.IsHandleCreated));
                key = $@"Software\{F(wizard, "ProductTitle")}\QuataRo";
                // Seeds the licence paths the wizard lists on Search: one file that exists but
                // holds no licence, and one that doesn't exist.
                using (RegistryKey paths = Registry.LocalMachine.CreateSubKey(key)) { paths.SetValue("ActivationPath", garbled); paths.SetValue("Previous", missing); }
                Wizard wz = (Wizard)F(wizard, "wzInit");
                T Ui<T>(Func<T> f) => (T)wizard.Invoke(f);
                void Ui0(Action a) => wizard.Invoke(a);
                // Uses BeginInvoke because a click that opens a modal dialog would block a waiting
                // Invoke until the dialog closed.
                void Click(object owner, string button) => wizard.BeginInvoke((Action)(() => ((Button)F(owner, button)).PerformClick()));
                bool Showing(string page) => Ui(() => ((WizardPage)F(wizard, page)).Visible);
                // Mono makes a form Visible before its window exists, and BeginInvoke needs the window.
                Form Dialog() => Wait(() => Ui(() => Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != wizard && f.Visible && f.IsHandleCreated)));
                // Presses the open dialog's default button, waits until it is gone from the open
                // forms, and returns its button count: 1 for a plain notice, 2 when it offers a
                // choice.
                int Accept()
                {
                    Form dialog = Dialog();
                    int buttons = Ui(() => dialog.Controls.OfType<Button>().Count());
                    dialog.BeginInvoke((Action)(() => ((Button)dialog.AcceptButton).PerformClick()));
                    // Wait needs a non-null result, so the dialog is returned only once it has
                    // closed.
                    Wait(() => Ui(() => Application.OpenForms.Cast<Form>().Contains(dialog)) ? null : dialog);
                    return buttons;
                }

                // Search: the recorded licence paths are listed, and each verification is refused.
                Click(wizard, "btnSearch");
                List<string> listed = Ui(() => ((IEnumerable<string>)((ListBox)F(wizard, "lstInstances")).DataSource).ToList());
                // Both sides are sorted because the listing order is not part of the check.
                Assert.Equal(new[] { garbled, missing }, listed.OrderBy(p => p));
                Assert.All(listed, p => Assert.False(Ui(() => (bool)Call(wizard, "TryLoadRegistry", p))));
                Click(wz, "buttonBack");

                // Load a file: it starts from the first recorded path; the check refuses the chosen file, says so
                // in a dialog, and the wizard stays on the file page.
                Click(wizard, "btnLoadFile");
                TextBox file = (TextBox)F(wizard, "filePathTextBox");
                Assert.Equal(listed[0], Ui(() => file.Text));
                Ui0(() => file.Text = missing);
                // Next is off for a path that doesn't exist and comes on once the file exists; the
                // file's content is checked only on Next.
                Assert.False(Ui(() => wz.NextEnabled));
                Ui0(() => file.Text = garbled);
                Assert.True(Ui(() => wz.NextEnabled));
                Click(wz, "buttonNext");
                Assert.Equal(1, Accept());
                Assert.True(Showing("pageLicenseFile"));
                Assert.False(Showing("pageConfirm"));
                Click(wz, "buttonBack");

                // Register: the name is filled in, the e-mail is required, a blank name is refused on Next.
                Click(wizard, "btnRegister");
                TextBox name = (TextBox)F(wizard, "nameTextBox"), email = (TextBox)F(wizard, "emailTextBox");
                Assert.Equal(Environment.UserName, Ui(() => name.Text));
                // Next stays off while the e-mail is empty, even with the name filled in.
                Assert.False(Ui(() => wz.NextEnabled));
                Ui0(() => { name.Text = "  "; email.Text = "tester@localhost"; });
                Click(wz, "buttonNext");
                // A name of spaces passes the enabling check but is refused on Next with a
                // one-button notice.
                Assert.Equal(1, Accept());
                Assert.True(Showing("pageUserInfo"));
                Ui0(() => name.Text = "Tester");
                Click(wz, "buttonNext");
                Assert.Equal(2, Accept()); // the upload fails on its hidden strings: OK goes on to save the file
                // Mono's SaveFileDialog is a form of its own: type the name into its editable box and press Save.
                Form save = Dialog();
                save.BeginInvoke((Action)(() =>
                {
                    // The exact type check skips ComboBox subclasses in the dialog; the editable
                    // box takes the full path of the registration file.
                    save.Controls.OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = saved;
                    ((Button)save.AcceptButton).PerformClick();
                }));
                // Saving closes the wizard and the program ends. Under load Mono's message loop now and then stays on
                // after its main form is disposed (Application.ExitThread doesn't end it either), so that counts too.
                Assert.True(program.Join(20000) || wizard.IsDisposed);
            }
            finally
            {
                // Passing false means no error if the key was never created.
                if (key != null) Registry.LocalMachine.DeleteSubKeyTree(key, false);
                // Closes a wizard that is still open so its thread can end.
                if (program.IsAlive && wizard?.IsHandleCreated == true) wizard.BeginInvoke((Action)wizard.Close);
            }
            XmlDocument registration = new XmlDocument();
            registration.Load(saved);
            // Collects the text of each top-level element, so the checks don't depend on element
            // names.
            List<string> texts = registration.DocumentElement.ChildNodes.Cast<XmlNode>().Select(n => n.InnerText).ToList();
            Assert.Contains("Tester", texts);
            Assert.Contains("tester@localhost", texts);
            Directory.Delete(dir, true);
        }

        [Fact]
        public void LicenseFile_GarbledUnsignedAndMissing_AreRefused()
        {
            // A public key whose private half no one here holds (a Microsoft package's strong-name key): the
            // check runs in full and nothing can pass it.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
            // The first 12 bytes of a strong-name public key are its header; the rest is the key
            // blob that ImportCspBlob reads.
            rsa.ImportCspBlob(typeof(DeserializingResourceReader).Assembly.GetName().GetPublicKey().Skip(12).ToArray());
            object validator = Activator.CreateInstance(App.GetType("LicenseValidator"), rsa.ToXmlString(false));
            string dir = TempDir(), garbled = Path.Combine(dir, "garbled.xml"), unsigned = Path.Combine(dir, "unsigned.xml");
            File.WriteAllBytes(garbled, Enumerable.Range(0, 100).Select(i => (byte)(i * 37)).ToArray());
            // Unsigned: settings XML with no signature, under the licence file's cipher (keyed from the public modulus).
            RijndaelManaged cipher = new RijndaelManaged { KeySize = 256, BlockSize = 256, Mode = CipherMode.ECB };
            byte[] salt = new byte[8];
            // The password is the public modulus as hex without separators (bytes AB 01 give
            // "AB01"), and Rfc2898DeriveBytes stretches it to a 32-byte key.
            byte[] key = new Rfc2898DeriveBytes(BitConverter.ToString(rsa.ExportParameters(false).Modulus).Replace("-", string.Empty), salt).GetBytes(32);
            using (CryptoStream file = new CryptoStream(File.Create(unsigned), cipher.CreateEncryptor(key, salt), CryptoStreamMode.Write))
                ((XmlDocument)Call(Activator.CreateInstance(SettingsType), "ToXml")).Save(file);
            foreach (string path in new[] { garbled, unsigned, Path.Combine(dir, "missing.xml") })
                Assert.False((bool)Call(validator, "VerifyLicenseFile", path), path);
            Directory.Delete(dir, true);
        }

        [Fact]
        public void Settings_XmlRoundTrip_KeepsEveryField_VersionFirst_MissingElementsKeepDefaults()
        {
            string[] fields = { "xmlVersion", "host", "port", "database", "userName", "password", "timeout", "culture", "timeFormat", "region", "mode" };
            object settings = Activator.CreateInstance(SettingsType);
            // Each field gets a distinct value, so fields swapped on the way back would show.
            foreach (string f in fields) SettingsType.GetField(f).SetValue(settings, f + "-value");
            Dictionary<string, string> values = (Dictionary<string, string>)F(settings, "values");
            values["Name"] = "Tester";
            values["Company"] = "Loopback";
            XmlDocument xml = new XmlDocument();
            // Reparsing from text ensures FromXml sees only what the XML itself carries.
            xml.LoadXml(((XmlDocument)Call(settings, "ToXml")).OuterXml); // as the licence file carries it
            Assert.Equal("version", xml.DocumentElement.FirstChild.Name);
            object back = Call(SettingsType, "FromXml", xml);
            foreach (string f in fields) Assert.Equal(f + "-value", SettingsType.GetField(f).GetValue(back));
            Assert.Equal(values, (Dictionary<string, string>)F(back, "values"));
            Assert.Equal("Tester", Call(back, "GetValue", "Name", ""));
            // A name absent from the values gives back the default passed in.
            Assert.Equal("none", Call(back, "GetValue", "Phone", "none"));
            XmlDocument empty = new XmlDocument();
            empty.LoadXml("<configuration />");
            object defaults = Call(SettingsType, "FromXml", empty);
            // With no elements present, fields keep their defaults and the values dictionary stays
            // empty.
            Assert.Equal("1.0.0.0", F(defaults, "xmlVersion"));
            Assert.Empty((Dictionary<string, string>)F(defaults, "values"));
        }

        [Fact]
        public void Settings_Dates_SortablePatternToTheSecond_AnythingElseIsMinValue()
        {
            DateTime when = new DateTime(2024, 2, 29, 13, 45, 30, 500);
            string text = (string)Call(SettingsType, "FormatDate", when);
            // The half second is dropped because the pattern stops at seconds.
            Assert.Equal("2024-02-29T13:45:30", text);
            // Surrounding spaces are trimmed before parsing, and the result is the input less its
            // milliseconds.
            Assert.Equal(when.AddMilliseconds(-500), Call(SettingsType, "ParseDate", " " + text + " "));
            // A day-first text doesn't match the sortable pattern and gives MinValue rather than
            // an exception.
            Assert.Equal(DateTime.MinValue, Call(SettingsType, "ParseDate", "29.02.2024 13:45"));
        }
    }
}

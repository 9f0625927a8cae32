/*
 * Builds WPF object trees from XAML held in XML, either directly or after passing the XML and a
 * stylesheet through XmlProcessor.TransformXml. Failures are reported as
 * UIElementFactoryException. The XElement overloads convert to an XPath navigable and defer to the
 * navigable overloads, and the stylesheet path ends in the direct loader. The file also defines
 * two input validation rules for bindings and a pair of interfaces for objects that route commands
 * to registered handlers.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.VisualBasic.CompilerServices;
using SolbeLia.Library.Xml;

namespace SolbeLia.Wpf
{
    public class UIElementFactory
    {
        /// <summary>
        /// The markup is written as OuterXml into a memory stream, rewound, and parsed by
        /// XamlReader.Load. The root it builds must be a DependencyObject, or the cast throws.
        /// Every error, including a null result, is traced and rethrown wrapped in
        /// UIElementFactoryException, so a null result arrives as one factory exception inside
        /// another.
        /// </summary>
        public static DependencyObject CreateUIElement(IXPathNavigable source)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            Trace.WriteLine("Creating User Interface");
            Trace.Indent();
            DependencyObject element = null;
            MemoryStream stream = null;
            TextWriter writer = null;
            try
            {
                XPathNavigator navigator = source.CreateNavigator();
                stream = new MemoryStream();
                writer = new StreamWriter(stream);
                writer.Write(navigator.OuterXml);
                writer.Flush();
                // Rewinding is needed because writing leaves the position at the end, where the
                // reader would find no content.
                stream.Position = 0;
                element = (DependencyObject)XamlReader.Load(stream);
                if (element == null)
                {
                    throw new UIElementFactoryException("Failed to transform User Interface");
                }
            }
            catch (Exception ex)
            {
                Trace.TraceError(string.Format("Error: {0}", ex.Message));
                throw new UIElementFactoryException("Failed to create user interface", ex);
            }
            finally
            {
                if (writer != null)
                {
                    // Disposing the writer also closes the memory stream it wraps.
                    writer.Dispose();
                }
                // Indent and Unindent stay paired on every path, so trace nesting is restored
                // after a failure.
                Trace.Unindent();
            }
            Trace.WriteLine("User interface created successfully");
            return element;
        }

        public static DependencyObject CreateUIElement(IXPathNavigable source, IXPathNavigable styleSheet)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            if (styleSheet == null)
            {
                throw new ArgumentNullException("styleSheet");
            }
            Trace.WriteLine(string.Format("Transforming User Interface from XElement with stylesheet {0}", styleSheet));
            Trace.Indent();
            DependencyObject element = null;
            try
            {
                // Failures inside the direct overload are wrapped again here, so the caller sees a
                // factory exception whose inner exception is itself a factory exception.
                IXPathNavigable transformed = XmlProcessor.TransformXml(source, styleSheet);
                element = CreateUIElement(transformed);
            }
            catch (Exception ex)
            {
                Trace.TraceError(string.Format("Error: {0}", ex.Message));
                throw new UIElementFactoryException("Failed to transform user interface", ex);
            }
            finally
            {
                Trace.Unindent();
            }
            Trace.WriteLine("User interface transformed successfully");
            return element;
        }

        public static DependencyObject CreateUIElement(XElement source)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            return CreateUIElement(XmlExtensions.ToXPathNavigable(source));
        }

        public static DependencyObject CreateUIElement(XElement source, IXPathNavigable styleSheet)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }
            if (styleSheet == null)
            {
                throw new ArgumentNullException("styleSheet");
            }
            return CreateUIElement(XmlExtensions.ToXPathNavigable(source), styleSheet);
        }
    }

    [Serializable]
    public class UIElementFactoryException : Exception
    {
        public UIElementFactoryException(string message)
            : base(message)
        {
        }

        public UIElementFactoryException(string message, Exception inner)
            : base(message, inner)
        {
        }

        public UIElementFactoryException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    /// <summary>
    /// Accepts a value that converts to int and is above zero, or at least zero when IncludeZero is
    /// set.
    /// </summary>
    public class PositiveIntegerValidationRule : ValidationRule
    {
        private bool _includeZero;

        public PositiveIntegerValidationRule()
        {
            _includeZero = false;
        }

        public PositiveIntegerValidationRule(bool includeZero)
        {
            _includeZero = includeZero;
        }

        public bool IncludeZero
        {
            get
            {
                return _includeZero;
            }
            set
            {
                _includeZero = value;
            }
        }

        /// <summary>
        /// Example: with IncludeZero false, "0" converts to 0, fails the greater-than-zero test and
        /// gets the greater-than-zero message. "abc" makes the conversion throw and gets the
        /// integer message.
        /// </summary>
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            try
            {
                int number = Conversions.ToInteger(value);
                bool isValid;
                if (_includeZero)
                {
                    isValid = number >= 0;
                }
                else
                {
                    isValid = number > 0;
                }
                if (isValid)
                {
                    return ValidationResult.ValidResult;
                }
                if (_includeZero)
                {
                    return new ValidationResult(false, "Please enter positive integer greater than or equal to zero.");
                }
                return new ValidationResult(false, "Please enter positive integer greater than zero.");
            }
            catch (Exception)
            {
                return new ValidationResult(false, "Please enter an integer.");
            }
        }
    }

    public class ExistingDirectoryValidationRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // A null or empty value fails with the directory-name message, and so does any value
            // that is not a string.
            string path = value as string;
            if (string.IsNullOrEmpty(path))
            {
                return new ValidationResult(false, "Please enter a valid directory name.");
            }
            try
            {
                DirectoryInfo directory = new DirectoryInfo(path);
                if (directory.Exists)
                {
                    return ValidationResult.ValidResult;
                }
                return new ValidationResult(false, string.Format("The directory {0} does not exist.", path));
            }
            catch (Exception)
            {
                // Reached when DirectoryInfo rejects the path text itself, such as a path
                // containing invalid characters.
                return new ValidationResult(false, string.Format("{0} is not a valid directory name.", path));
            }
        }
    }

    /// <summary>
    /// Contract for an object that maps each ICommand to an execute action and a can-execute
    /// predicate, and runs or queries them on request.
    /// </summary>
    public interface ICommandSink
    {
        void RegisterCommand(ICommand command, Action<object> execute, Predicate<object> canExecute);
        void UnregisterCommand(ICommand command);
        void ExecuteCommand(ICommand command, object parameter, bool handled);
        bool CanExecuteCommand(ICommand command, object parameter, bool handled);
    }

    /// <summary>
    /// Implemented by objects that expose the sink that handles their commands.
    /// </summary>
    public interface ICommandTarget
    {
        ICommandSink CommandSink { get; }
    }
}

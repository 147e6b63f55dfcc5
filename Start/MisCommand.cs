/*
 * Creates a concrete public class from the assembly that holds UserFeedback by name, calls one of
 * its public methods with arguments converted from strings, and prints the result. UserFeedback
 * receives the feedback URL. A class with a (string, string) constructor receives the user name
 * and connect string. A class with a parameterless constructor is created bare. Otherwise the
 * arguments are matched to a constructor, which is run and ends the command. Usage problems exit
 * 2. Other errors, including those thrown inside the invoked code, exit 1.
 */
using System;
using System.Configuration;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using VelveTra.SystemSettings;

namespace Start
{
    /// <summary>
    /// mis CLASS METHOD [ARG...]: builds a VelveTra business object by class name with the user name and
    /// connect string from Start.exe.config, calls one public method and prints the result.
    /// </summary>
    public static class MisCommand
    {
        /// <summary>Thrown for a usage fault: an unknown class or method, a wrong argument count or value.</summary>
        class UsageException : Exception
        {
            public UsageException(string message) : base(message) { }
        }

        public static int Run(string[] args)
        {
            var settings = ConfigurationManager.AppSettings;
            // A key missing from the config's AppSettings comes back as null and is passed on as
            // null.
            return Run(args, settings["MisUserName"], settings["MisConnectString"], settings["FeedbackUrl"]);
        }

        public static int Run(string[] args, string userName, string connectString, string feedbackUrl)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: Start.exe mis CLASS METHOD [ARG...]");
                return 2;
            }
            try
            {
                Type type = FindClass(args[0]);
                object target;
                // The array rest holds the method name followed by its arguments. In the
                // constructor-only branch it is all constructor arguments.
                string[] rest = args.Skip(1).ToArray();
                // UserFeedback is tested before the constructor probes, so it always receives the
                // feedback URL rather than the user name and connect string.
                if (type == typeof(UserFeedback))
                    target = new UserFeedback(feedbackUrl);
                else if (type.GetConstructor(new[] { typeof(string), typeof(string) }) != null)
                    target = Activator.CreateInstance(type, userName, connectString);
                else if (type.GetConstructor(Type.EmptyTypes) != null)
                    target = Activator.CreateInstance(type);
                else
                {
                    // The constructor is the job: the arguments after the class name are its parameters.
                    ConstructorInfo[] constructors = type.GetConstructors();
                    object[] values;
                    // Every remaining argument goes to the constructor, and the object it builds
                    // is discarded.
                    MethodBase constructor = Choose(type.Name, constructors, rest, out values);
                    ((ConstructorInfo)constructor).Invoke(values);
                    return 0;
                }
                if (rest.Length < 1)
                    throw new UsageException("usage: Start.exe mis CLASS METHOD [ARG...]");

                // Names match case-insensitively. IsSpecialName leaves out property accessors and
                // operators. Inherited public methods are included, both static and instance.
                MethodInfo[] methods = type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static)
                    .Where(m => string.Equals(m.Name, rest[0], StringComparison.OrdinalIgnoreCase) && !m.IsSpecialName).ToArray();
                if (methods.Length == 0)
                    throw new UsageException(string.Format("mis: {0} has no public method {1}", type.FullName, rest[0]));
                object[] arguments;
                // The message name uses methods[0].Name, so errors show the method's declared
                // casing, not the user's typing.
                var method = (MethodInfo)Choose(type.Name + "." + methods[0].Name, methods, rest.Skip(1).ToArray(), out arguments);
                Print(method.Invoke(method.IsStatic ? null : target, arguments), method.ReturnType);
                return 0;
            }
            catch (UsageException e)
            {
                Console.Error.WriteLine(e.Message);
                return 2;
            }
            catch (Exception e)
            {
                // Reflection wraps exceptions thrown by the invoked code. Unwrapping reports the
                // real message, and line breaks are flattened so the error stays on one line.
                while (e is TargetInvocationException && e.InnerException != null)
                    e = e.InnerException;
                Console.Error.WriteLine("mis: " + e.Message.Replace("\r", " ").Replace("\n", " "));
                return 1;
            }
        }

        /// <summary>A public class of VelveTra by its name or a dotted tail of its full name (Customer, Customers.Customer).</summary>
        static Type FindClass(string name)
        {
            Type[] types = typeof(UserFeedback).Assembly.GetExportedTypes().Where(t => t.IsClass && !t.IsAbstract).ToArray();
            // An exact "VelveTra." full name wins before the suffix search. For example,
            // "Customer" finds VelveTra.Customer and is not reported as ambiguous with
            // VelveTra.Customers.Customer.
            Type[] found = types.Where(t => string.Equals(t.FullName, "VelveTra." + name, StringComparison.OrdinalIgnoreCase)).ToArray();
            if (found.Length == 0)
                found = types.Where(t => t.FullName.EndsWith("." + name, StringComparison.OrdinalIgnoreCase)).ToArray();
            if (found.Length == 0)
                throw new UsageException("mis: no business object class " + name);
            if (found.Length > 1)
                throw new UsageException(string.Format("mis: {0} is ambiguous: {1}", name, string.Join(", ", found.Select(t => t.FullName))));
            return found[0];
        }

        /// <summary>
        /// The first overload whose parameters take the arguments, with the arguments converted. Left-out optional
        /// parameters get their defaults; a last Object() parameter also takes all remaining arguments as its items.
        /// </summary>
        static MethodBase Choose(string name, MethodBase[] overloads, string[] args, out object[] values)
        {
            string fault = null;
            // Ordering by a bool puts false first, so overloads whose parameter count equals the
            // argument count are tried first. The stable sort keeps the declared order among the
            // rest.
            foreach (MethodBase overload in overloads.OrderBy(o => o.GetParameters().Length != args.Length))
            {
                ParameterInfo[] parameters = overload.GetParameters();
                int required = parameters.Count(p => !p.IsOptional);
                // Gathering applies only when the last parameter is object[] (by-ref included) and
                // there are more arguments than parameters. For example, (a, items) with arguments
                // x y z gives a = x and items = {y, z}. With x y, the y is split on commas
                // instead.
                bool gather = parameters.Length > 0 && Element(parameters[parameters.Length - 1].ParameterType) == typeof(object[])
                    && args.Length > parameters.Length;
                // An overload is skipped when the arguments are too few for its required
                // parameters, or too many when it cannot gather them.
                if (args.Length < required || (args.Length > parameters.Length && !gather))
                    continue;
                try
                {
                    // A conversion error moves on to the next overload. Only the first error's
                    // message is kept, and it is reported if no overload fits.
                    values = new object[parameters.Length];
                    for (int i = 0; i < parameters.Length; i++)
                    {
                        if (gather && i == parameters.Length - 1)
                            values[i] = args.Skip(i).Select(Item).ToArray();
                        else if (i < args.Length)
                            values[i] = Convert(args[i], Element(parameters[i].ParameterType) == typeof(object)
                                && parameters[i].Name.EndsWith("DataSet", StringComparison.OrdinalIgnoreCase) ? typeof(DataSet) : Element(parameters[i].ParameterType));
                        else
                            values[i] = parameters[i].DefaultValue;
                    }
                    return overload;
                }
                catch (Exception e)
                {
                    if (fault == null)
                        fault = string.Format("mis: {0}: {1}", name, e.Message);
                }
            }
            if (fault != null)
                throw new UsageException(fault);
            // This is reached only when no overload's count fit. It lists each overload's
            // parameter names, joined by " or ".
            throw new UsageException(string.Format("mis: wrong argument count for {0}: takes {1}", name,
                string.Join(" or ", overloads.Select(o => "(" + string.Join(", ", o.GetParameters().Select(p => p.Name)) + ")"))));
        }

        static Type Element(Type type)
        {
            // By-ref parameters are converted as their element type, so ref and out parameters
            // still receive a value.
            return type.IsByRef ? type.GetElementType() : type;
        }

        static object Item(string text)
        {
            // An empty item becomes DBNull.Value, so "a,,b" yields {"a", DBNull, "b"}.
            return text.Length == 0 ? (object)DBNull.Value : text;
        }

        /// <summary>
        /// One argument as the parameter's type: a DataSet or DataTable from an XML file (also for an untyped parameter
        /// named ...DataSet), an Object() from a comma-separated list.
        /// </summary>
        static object Convert(string text, Type type)
        {
            if (type == typeof(string) || type == typeof(object))
                return text;
            if (type == typeof(DataSet) || type == typeof(DataTable))
            {
                var data = new DataSet();
                // ReadXml with a string reads the XML from the file or URL that the argument
                // names.
                data.ReadXml(text);
                if (type == typeof(DataSet))
                    return data;
                if (data.Tables.Count == 0)
                    throw new InvalidDataException(text + " holds no table");
                return data.Tables[0];
            }
            // A DataTable parameter receives the first table, and a file with no tables is an
            // error.
            if (type == typeof(object[]))
                return text.Split(',').Select(Item).ToArray();
            if (type == typeof(byte[]))
                return File.ReadAllBytes(text);
            Type inner = Nullable.GetUnderlyingType(type);
            if (inner != null)
                return text.Length == 0 ? null : Convert(text, inner);
            if (type.IsEnum)
                return Enum.Parse(type, text, true);
            if (type == typeof(Guid))
                return new Guid(text);
            if (typeof(IConvertible).IsAssignableFrom(type))
                return System.Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
            throw new NotSupportedException("cannot take a " + type.Name + " from the command line");
        }

        static void Print(object result, Type type)
        {
            // A void method or a null result prints nothing.
            if (type == typeof(void) || result == null)
                return;
            var data = result as DataSet;
            var table = result as DataTable;
            // A DataSet prints as its XML, a DataTable is written as XML to standard output, a
            // byte[] prints as base64, and anything else prints as invariant-culture text.
            if (data != null)
                Console.WriteLine(data.GetXml());
            else if (table != null)
                table.WriteXml(Console.Out);
            else if (result is byte[])
                Console.WriteLine(System.Convert.ToBase64String((byte[])result));
            else
                Console.WriteLine(System.Convert.ToString(result, CultureInfo.InvariantCulture));
        }
    }
}

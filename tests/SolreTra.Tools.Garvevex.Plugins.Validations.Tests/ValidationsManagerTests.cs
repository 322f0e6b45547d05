/*
 * Tests of ValidationsManager, which is built over a class table parsed from inline XML and is
 * given plugin types through AddValidation. GetValidations returns delegates for a class id,
 * optionally narrowed to one attribute id. The tests show which plugin methods become checks:
 * those tagged for the class, for its superclass, or for its BACnet class. Attribute-tagged
 * methods that also take a PropertyHandler are returned only for their attribute. Methods with
 * other return types or parameter counts are skipped. Each check yields Failure lists built by
 * Fail, whose reasons the tests compare.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;
using Xunit;

namespace SolreTra.Tools.Garvevex.Plugins.Validations.Tests
{
    /// <summary>
    /// Tagged with BACnet class 50, which the XML gives class 101 as its bacnetClassid, so Protocol
    /// runs for class 101 but not for class 100.
    /// </summary>
    [BACnetClass((ClassSet)50)]
    public class ProtocolChecks : IValidationPlugin
    {
        public List<Failure> Protocol(IValidatableObject obj) => ValidationsManagerTests.Fail("protocol", obj);
    }

    /// <summary>
    /// The type-level tag makes Base a check for class 100 and, through superClassid, for class
    /// 101.
    /// </summary>
    [GarvevexClass((ClassSet)100)]
    public class BaseChecks : IValidationPlugin
    {
        public List<Failure> Base(IValidatableObject obj) => ValidationsManagerTests.Fail("base", obj);

        /// <summary>
        /// This two-parameter method is returned only by the overload that takes an attribute id,
        /// and only for attribute 85; it is absent from the class-level list for class 100.
        /// </summary>
        [Attribute((AttributeSet)85)]
        public List<Failure> Count(IValidatableObject obj, PropertyHandler handler) => ValidationsManagerTests.Fail("count", obj);

        /// <summary>
        /// It returns a string rather than a failure list, and the class 100 test sees only "base",
        /// so it is not taken as a check.
        /// </summary>
        public string NotAValidation(IValidatableObject obj) => "ignored";
    }

    /// <summary>
    /// The type carries no class tag, so only methods tagged themselves are picked up.
    /// </summary>
    public class DerivedChecks : IValidationPlugin
    {
        [GarvevexClass((ClassSet)101)]
        public List<Failure> Derived(IValidatableObject obj) => ValidationsManagerTests.Fail("derived", obj);

        /// <summary>
        /// Neither this method nor its type is tagged, and the first test's result has no
        /// "untagged", so it never runs.
        /// </summary>
        public List<Failure> Untagged(IValidatableObject obj) => ValidationsManagerTests.Fail("untagged", obj);
    }

    [GarvevexClass((ClassSet)100)]
    public class HelperChecks : IValidationPlugin
    {
        public List<Failure> Helped(IValidatableObject obj) => ValidationsManagerTests.Fail("helped", obj);

        /// <summary>
        /// Zero parameters: the third test shows it is not collected.
        /// </summary>
        public List<Failure> NoFailures() => new List<Failure>();

        /// <summary>
        /// Three parameters: also not collected, as the third test shows.
        /// </summary>
        public List<Failure> Merge(IValidatableObject obj, PropertyHandler handler, List<Failure> more) => more;
    }

    public class ValidationsManagerTests
    {
        /// <summary>
        /// Class 100 is the base; class 101 names 100 as its superclass and BACnet class 50 as its
        /// protocol class.
        /// </summary>
        private const string ClassXml =
            "<objectClasses xmlns='http://solretra.com/GarvevexIII/2002/3/Core'>" +
            "<objectClass id='100'><propertyDefns/></objectClass>" +
            "<objectClass id='101' superClassid='100' bacnetClassid='50'><propertyDefns/></objectClass>" +
            "</objectClasses>";

        /// <summary>
        /// Registration order is derived, base, protocol, yet the first test expects protocol,
        /// base, derived, so the result order comes from the class relations, not from the order of
        /// AddValidation calls.
        /// </summary>
        private static ValidationsManager Manager()
        {
            var manager = new ValidationsManager(new Classes.Classes(new MemoryStream(Encoding.UTF8.GetBytes(ClassXml))));
            manager.AddValidation(typeof(DerivedChecks));
            manager.AddValidation(typeof(BaseChecks));
            manager.AddValidation(typeof(ProtocolChecks));
            return manager;
        }

        [Fact]
        public void RunsTheTaggedMethodsOfAClassAndItsAncestorsGivingFailures()
        {
            var obj = new CheckedObject();

            // Each check is a delegate over the object; SelectMany runs them in the order returned
            // and flattens their failures.
            var reasons = Manager().GetValidations((ClassSet)101).SelectMany(check => check(obj)).Select(f => f.Reason).ToList();

            Assert.Equal(new[] { "protocol", "base", "derived" }, reasons);
        }

        [Fact]
        public void AttributeChecksRunOnlyForTheirAttribute()
        {
            var manager = Manager();
            var obj = new CheckedObject();

            // Attribute checks take the object and a handler; null is enough here because Count
            // ignores the handler.
            var count = manager.GetValidations((ClassSet)101, (AttributeSet)85).SelectMany(check => check(obj, null)).ToList();

            Assert.Equal("count", Assert.Single(count).Reason);
            // The failure keeps the very object the check was given, as Fail passes it through.
            Assert.Same(obj, count[0].SourceObject);
            // No method is tagged for attribute 86, so the list is empty rather than null.
            Assert.Empty(manager.GetValidations((ClassSet)101, (AttributeSet)86));
            // Class 100 has no superclass or BACnet class, so only Base applies; Count stays out
            // because it is attribute-only.
            Assert.Equal(new[] { "base" }, manager.GetValidations((ClassSet)100).SelectMany(check => check(obj)).Select(f => f.Reason));
        }

        [Fact]
        public void MethodsWithoutParametersOrWithThreeAreNoChecks()
        {
            // A fresh manager holding only HelperChecks, so nothing from the other plugins leaks
            // into the result.
            var manager = new ValidationsManager(new Classes.Classes(new MemoryStream(Encoding.UTF8.GetBytes(ClassXml))));
            manager.AddValidation(typeof(HelperChecks));

            var reasons = manager.GetValidations((ClassSet)100).SelectMany(check => check(new CheckedObject())).Select(f => f.Reason);

            Assert.Equal(new[] { "helped" }, reasons);
        }

        /// <summary>
        /// Builds a one-item list with an error-severity failure carrying the given reason and
        /// source object, so each test can tell which check ran.
        /// </summary>
        internal static List<Failure> Fail(string reason, IValidatableObject obj) =>
            new List<Failure> { new Failure(reason, Severity.Error, new StringResources(), obj) };

        /// <summary>
        /// A minimal object of class 101 with BACnet class 50; members the checks do not need throw
        /// NotSupportedException, so a check touching them would fail the test.
        /// </summary>
        private sealed class CheckedObject : IValidatableObject
        {
            public IObjects Objects => throw new NotSupportedException();
            public bool Deleted => false;
            public BACoid ObjectIdentifier => throw new NotSupportedException();
            public ClassSet ClassId => (ClassSet)101;
            public ClassSet BacNetClass => (ClassSet)50;
            public Classes.Elements.ObjectClass Class => throw new NotSupportedException();
            public IEnumerable<IValidatableObject> Children => Enumerable.Empty<IValidatableObject>();
            public IEnumerable<IValidatableObject> Descendants => Enumerable.Empty<IValidatableObject>();
            public PropertyHandler GetProperty(AttributeSet id) => throw new NotSupportedException();
            public string Reference => "obj";
            public IValidatableObject Parent => null;
            public void Delete() => throw new NotSupportedException();
            public IValidatableObject Add(ClassSet classToCreate) => throw new NotSupportedException();
            public IValidatableObject Add(ClassSet classToCreate, int instanceBase) => throw new NotSupportedException();
            public int Instance { get; set; }
        }
    }
}

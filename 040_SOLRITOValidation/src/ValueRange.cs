/*
 * Checks values against min–max ranges and reads position values by dotted property path.
 * ValueRangeController turns a measurement into the range's unit before comparing, so the fault
 * text carries that unit's symbol. ValidationValueHelper finds the first path segment on the
 * position, its geometry or its loads, then walks the rest of the path by reflection. The message
 * IDs it hands out live in one static dictionary that every instance shares.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Validation.Ressource;
using SellaVia.Measurement;

namespace SOLRITO.Validation
{
    /// <summary>
    /// The allowed range of a value; Min and Max are given in Unit.
    /// </summary>
    internal interface IValueRange
    {
        double Min { get; }
        double Max { get; }
    }

    internal interface IValueRange<T> : IValueRange where T : MeasurementBase
    {
        MeasurementUnit<T> Unit { get; }
    }

    /// <summary>
    /// Checks a value against its range; the text of the fault, empty when the value is in range.
    /// </summary>
    internal class ValueRangeController
    {
        public ValueRangeController(AppMeasureUnit measureUnit)
        {
            MeasureUnit = measureUnit;
        }

        public AppMeasureUnit MeasureUnit { get; }

        public string check<T>(T value, IValueRange<T> range) where T : MeasurementBase<T, MeasurementUnit<T>>, new()
        {
            return check(value.Value(range.Unit), range, " " + range.Unit.Symbol);
        }

        public string check(double value, object range)
        {
            // Ranges stored as object, as in ValueRanges, come here without a unit symbol; the
            // cast throws if the object is not an IValueRange.
            return check(value, (IValueRange)range, string.Empty);
        }

        private static string check(double value, IValueRange range, string symbol)
        {
            // Both bounds are inclusive. With Min 10 and Max 50, the value 10 passes, while 9
            // yields the lower-than text followed by " 10" and the symbol.
            if (value < range.Min) return $"{ValueRangeRessource.IsLowerThan} {range.Min}{symbol}";
            if (value > range.Max) return $"{ValueRangeRessource.IsGreaterThan} {range.Max}{symbol}";
            return string.Empty;
        }
    }

    /// <summary>
    /// Reads a value of a position by its dotted property name ("Slab.h", "StaticLoad.VEd") and
    /// gives each such name its own message ID, numbered after the kernels' own messages.
    /// </summary>
    internal class ValidationValueHelper
    {
        private static readonly Dictionary<string, EValidationMessageID> s_ids = new Dictionary<string, EValidationMessageID>();

        public EValidationMessageID getId(string propertyName)
        {
            lock (s_ids)
            {
                if (!s_ids.TryGetValue(propertyName, out var id))
                {
                    // A new name gets the count of enum values plus the count of names seen so
                    // far. With 40 enum values, the first name gets 40 and the next 41, and a
                    // repeated name keeps its ID.
                    id = (EValidationMessageID)(Enum.GetValues(typeof(EValidationMessageID)).Length + s_ids.Count);
                    s_ids.Add(propertyName, id);
                }
                return id;
            }
        }

        public T getValue<T>(string propertyName, HDBPosition position)
        {
            var names = propertyName.Split('.');
            // Position is tried before Geometry and Loads, so a first segment found on the
            // position wins. First throws when none of the three has it.
            object owner = new object[] { position, position.Geometry, position.Loads }.First(o => o.GetType().GetProperty(names[0]) != null);
            // The walk starts again at names[0], now read from the owner that was found.
            foreach (var name in names)
            {
                owner = owner.GetType().GetProperty(name).GetValue(owner, null);
            }
            if (owner is T value) return value;
            // A plain value that is not a measurement property, such as a number, is converted
            // with Convert.ChangeType instead.
            var measure = owner.GetType().GetInterface(typeof(IMeasurementProperty<>).Name);
            if (measure == null) return (T)Convert.ChangeType(owner, typeof(T));
            // The measurement type is known only at run time, so measurementValue is closed over
            // it by reflection.
            return (T)typeof(ValidationValueHelper).GetMethod(nameof(measurementValue), BindingFlags.NonPublic | BindingFlags.Static)
                .MakeGenericMethod(measure.GetGenericArguments()[0]).Invoke(null, new[] { owner });
        }

        private static T measurementValue<T>(IMeasurementProperty<T> measurement) where T : MeasurementBase<T, MeasurementUnit<T>>, new()
        {
            // The value is rebuilt as a measurement in the first unit listed for its type.
            var unit = MeasurementUnit<T>.GetUnits()[0];
            return unit.Create(measurement[unit]);
        }
    }
}

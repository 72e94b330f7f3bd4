/*
 * Holds the state that a render traversal carries from entity to entity: the StringBuilder output,
 * the layer and material collections, a default material and the width and height. GetMaterial and
 * GetColor resolve the current material and color from RenderedAttributes.
 */
using devDept.Eyeshot;
using devDept.Eyeshot.ViewportLayout;
using devDept.Graphics;
using System;
using System.Drawing;
using System.Text;

internal sealed class RenderTraversalParams : TraversalParams
{
    public StringBuilder Output;
    public LayerKeyedCollection Layers;
    public MaterialKeyedCollection Materials;
    Material defaultMaterial;
    public double Width, Height;
    /// <summary>
    /// Both getters read this; it starts as a new instance, so it is never null right after
    /// construction.
    /// </summary>
    internal GfxAttributesRendered RenderedAttributes = new GfxAttributesRendered();

    public RenderTraversalParams(StringBuilder output, devDept.Geometry.Transformation transformation, 
             LayerKeyedCollection layers, MaterialKeyedCollection materials, 
             Material defaultMaterial, double width, double height, BlockKeyedCollection blocks) : base(transformation, blocks)
    {
        Output = output;
        Layers = layers;
        Materials = materials;
        this.defaultMaterial = defaultMaterial;
        Width = width;
        Height = height;
    }

    public Material GetMaterial()
    {
        // A null or empty material name falls back to the default material passed to the
        // constructor.
        if (!String.IsNullOrEmpty(RenderedAttributes.MaterialName))
        {
            return Materials[RenderedAttributes.MaterialName];
        }
        return defaultMaterial;
    }

    public Color GetColor()
    {
        if (!String.IsNullOrEmpty(RenderedAttributes.MaterialName))
        {
            // A named material's diffuse color takes precedence over the attribute's own Color.
            return Materials[RenderedAttributes.MaterialName].Diffuse;
        }
        return RenderedAttributes.Color;
    }
}

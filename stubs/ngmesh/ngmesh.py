#!/usr/bin/python3
"""Stand-in for the Netgen mesher program ngmesh.exe, the maker's own build of Netgen (not to be had).

Called as the program calls it, in the temp folder:  ngmesh.exe <geometry file> <meshparameters.txt>
The geometry is a STEP file (CAD, millimetres), an STL surface or a Netgen 2D spline file (.in2d).
meshparameters.txt holds one value a line: meshing control, max size, min size, grading, grading
parameter, elements per edge, elements per curve, delaunay, safety factor, second order, quad
dominated, optimisation steps, volume mesh, surface and volume optimisation steps, then the count of
refinement points and x, y, z, size for each. The meshing is done by Debian's python3-netgen and the
mesh written as ngmeshed.vol in the working directory; the exit code is 0 on success, else 1.
The refinement points go to Netgen as a mesh-size file (meshsize.txt beside the result).
"""
import ctypes
import os
import struct
import sys

import netgen
from netgen.meshing import MeshingParameters, MeshingStep


def set_global_parameters(values, sizeFileName):
    """Netgen's CAD meshing takes the local sizes from its global meshing parameters, which this
    version's Python binding leaves at their defaults; nglib's Ng_Meshing_Parameters sets them."""
    nglib = ctypes.CDLL(os.path.join(netgen._netgen_lib_dir, "libnglib.so.6.2"))
    parameters = ctypes.create_string_buffer(0x88)
    nglib._ZN5nglib21Ng_Meshing_ParametersC1Ev(parameters)
    # uselocalh, maxh, minh; grading, elementsperedge, elementspercurve; meshsize_filename
    struct.pack_into("i4xdd", parameters, 0, int(values[0]), values[1], values[2])
    struct.pack_into("ddd", parameters, 0x20, values[4], values[5], values[6])
    struct.pack_into("P", parameters, 0x60, ctypes.addressof(sizeFileName))
    nglib._ZN5nglib21Ng_Meshing_Parameters19Transfer_ParametersEv(parameters)


def main(geometryFile, parameterFile):
    values = [float(line) for line in open(parameterFile) if line.strip()]
    count = int(values[15])
    with open("meshsize.txt", "w") as sizes:
        sizes.write("%d\n" % count)
        for i in range(count):
            sizes.write("%r %r %r %r\n" % tuple(values[16 + 4 * i:20 + 4 * i]))
        sizes.write("0\n")
    sizeFileName = ctypes.create_string_buffer(os.path.abspath("meshsize.txt").encode())
    set_global_parameters(values, sizeFileName)
    parameters = MeshingParameters(maxh=values[1], grading=values[4], segmentsperedge=values[5],
                                   curvaturesafety=values[6], quad_dominated=values[10] == 1,
                                   optsteps2d=int(values[13]), optsteps3d=int(values[14]),
                                   meshsizefilename=sizeFileName.value.decode(),
                                   perfstepsend=MeshingStep.MESHVOLUME if values[12] == 1 else MeshingStep.MESHSURFACE)
    name = geometryFile.lower()
    if name.endswith(".stl"):
        from netgen.stl import LoadSTLGeometry
        geometry = LoadSTLGeometry(geometryFile)
    elif name.endswith(".in2d"):
        from netgen.geom2d import SplineGeometry
        geometry = SplineGeometry(geometryFile)
    else:
        from netgen.NgOCC import LoadOCCGeometry
        geometry = LoadOCCGeometry(geometryFile)
    mesh = geometry.GenerateMesh(mp=parameters)
    if values[9] == 1:
        mesh.SecondOrder()
    mesh.Save("ngmeshed.vol")
    return 0 if len(mesh.Points()) > 0 else 1


if __name__ == "__main__":
    sys.exit(main(sys.argv[1], sys.argv[2]))

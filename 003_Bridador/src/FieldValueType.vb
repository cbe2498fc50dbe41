''' <summary>
''' Numbers every kind of result value the program can show, and declares the interfaces that hand
''' those values out per node or per element, render them and report their limits. FieldValueType
''' members carry explicit numbers from 1 up, with a separate block from 201 to 440 and a Maximum
''' member of 500 that lies above every other member. IFieldValueGroup is keyed by these members for
''' lookups, units and rendering. IEditListRow describes a single editable list row, and
''' IFieldValueThing describes an object that exposes a MaxAndMinClass. No member is numbered 0, so
''' a FieldValueType variable left at its default of 0 matches no name.
''' </summary>
Public Enum FieldValueType
    ''' <summary>
    ''' Vector quantities are laid out as the magnitude followed directly by its X, Y and Z
    ''' components, so DisplacementMag is 1 and DisplacementZ is 4. Velocity (8 to 11), acceleration
    ''' (12 to 15), heat flux (76 to 79) and several later groups repeat the same four-slot pattern.
    ''' </summary>
    DisplacementMag = 1
    DisplacementX = 2
    DisplacementY = 3
    DisplacementZ = 4
    RotationX = 5
    RotationY = 6
    RotationZ = 7
    VelocityMag = 8
    VelocityX = 9
    VelocityY = 10
    VelocityZ = 11
    AccelerationMag = 12
    AccelerationX = 13
    AccelerationY = 14
    AccelerationZ = 15
    ''' <summary>
    ''' Tensor components come in the order XX, YY, ZZ, XY, YZ, ZX, which is the same order the
    ''' strain block at 124 to 129 uses.
    ''' </summary>
    StressXX = 16
    StressYY = 17
    StressZZ = 18
    StressXY = 19
    StressYZ = 20
    StressZX = 21
    StressRR = 22
    StressRZ = 23
    StressNormal = 24
    StressVonMises = 25
    StressVonMisesUpper = 26
    StressVonMisesBottom = 27
    StressVonMisesMembrane = 28
    StressVonMisesMax = 29
    StressTresca = 30
    StressPrincipal1 = 31
    StressPrincipal2 = 32
    StressPrincipal3 = 33
    StressPrincipal1US = 34
    StressPrincipal2US = 35
    StressPrincipal1BS = 36
    StressPrincipal2BS = 37
    StressPrincipal1Membrane = 38
    StressPrincipal2Membrane = 39
    MomentX = 40
    MomentY = 41
    MomentXY = 42
    MomentMaxPrincipal = 43
    MomentMinPrincipal = 44
    ShearXZ = 45
    ShearYZ = 46
    Angle = 47
    Temperature = 48
    ForceTensile = 49
    ForceShearLocalY = 50
    ForceShearLocalZ = 51
    Torsion = 52
    BendingMomentLocalY = 53
    BendingMomentLocalZ = 54
    StressLongitudinalPoint1 = 55
    StressLongitudinalPoint2 = 56
    StressLongitudinalPoint3 = 57
    StressLongitudinalPoint4 = 58
    StressLongitudinalUserDefined = 59
    AverageVelocity = 60
    Velocity = 61
    FlowRate = 62
    Pressure = 63
    VelocityPotential = 64
    StreamFunction = 65
    Vorticity = 66
    ElectricVoltage = 67
    ElectricCurrent = 68
    dPdX = 69
    dPdY = 70
    dZdX = 71
    dZdY = 72
    MagneticFieldStrength = 73
    dBdX = 74
    dBdY = 75
    HeatFluxMag = 76
    HeatFluxX = 77
    HeatFluxY = 78
    HeatFluxZ = 79
    CurrentDensityMag = 80
    CurrentDensityX = 81
    CurrentDensityY = 82
    CurrentDensityZ = 83
    ElectricFieldMag = 84
    ElectricFieldX = 85
    ElectricFieldY = 86
    ElectricFieldZ = 87
    ElectricFluxDensityMag = 88
    ElectricFluxDensityX = 89
    ElectricFluxDensityY = 90
    ''' <summary>
    ''' This group and the magnetic field intensity group after it have only Mag, X and Y members,
    ''' so they take three slots rather than four.
    ''' </summary>
    ElectricFluxDensityZ = 91
    MagneticFluxLines = 92
    MagneticFluxDensityMag = 93
    MagneticFluxDensityX = 94
    MagneticFluxDensityY = 95
    MagneticFieldIntensityMag = 96
    MagneticFieldIntensityX = 97
    MagneticFieldIntensityY = 98
    PowerDensity = 99
    EnergyDensity = 100
    TwistAngle = 101
    Custom1 = 102
    VorticityMag = 103
    VorticityX = 104
    VorticityY = 105
    VorticityZ = 106
    ''' <summary>
    ''' The U/V members mirror the earlier XX/YY/XY stress, moment and shear members, but they have
    ''' their own numbers, 107 to 114.
    ''' </summary>
    StressUU = 107
    StressVV = 108
    StressUV = 109
    MomentU = 110
    MomentV = 111
    MomentUV = 112
    ShearUW = 113
    ShearVW = 114
    DynamicPressure = 115
    ''' <summary>
    ''' Reaction force and reaction moment again follow the magnitude-then-X, Y, Z layout, ending at
    ''' 123.
    ''' </summary>
    ReactionForceMag = 116
    ReactionForceX = 117
    ReactionForceY = 118
    ReactionForceZ = 119
    ReactionMomentMag = 120
    ReactionMomentX = 121
    ReactionMomentY = 122
    ReactionMomentZ = 123

    ''' <summary>
    ''' Strain continues straight on from 123, and no member uses the numbers 131 to 200.
    ''' </summary>
    StrainXX = 124
    StrainYY = 125
    StrainZZ = 126
    StrainXY = 127
    StrainYZ = 128
    StrainZX = 129
    StrainEnergyDensity = 130

    ''' <summary>
    ''' The Lam members fill 201 to 440 in blocks of six, one block for each index from 1 to 40,
    ''' always in the order P1B, P2B, UVB, P1U, P2U, UVU. A member's value is 195 + 6 × index + its
    ''' position in that order (0 to 5); for example, LamP1U3 is 195 + 18 + 3 = 216.
    ''' </summary>
    LamP1B1 = 201
    LamP2B1 = 202
    LamUVB1 = 203
    LamP1U1 = 204
    LamP2U1 = 205
    LamUVU1 = 206
    LamP1B2 = 207
    LamP2B2 = 208
    LamUVB2 = 209
    LamP1U2 = 210
    LamP2U2 = 211
    LamUVU2 = 212
    LamP1B3 = 213
    LamP2B3 = 214
    LamUVB3 = 215
    LamP1U3 = 216
    LamP2U3 = 217
    LamUVU3 = 218
    LamP1B4 = 219
    LamP2B4 = 220
    LamUVB4 = 221
    LamP1U4 = 222
    LamP2U4 = 223
    LamUVU4 = 224
    LamP1B5 = 225
    LamP2B5 = 226
    LamUVB5 = 227
    LamP1U5 = 228
    LamP2U5 = 229
    LamUVU5 = 230
    LamP1B6 = 231
    LamP2B6 = 232
    LamUVB6 = 233
    LamP1U6 = 234
    LamP2U6 = 235
    LamUVU6 = 236
    LamP1B7 = 237
    LamP2B7 = 238
    LamUVB7 = 239
    LamP1U7 = 240
    LamP2U7 = 241
    LamUVU7 = 242
    LamP1B8 = 243
    LamP2B8 = 244
    LamUVB8 = 245
    LamP1U8 = 246
    LamP2U8 = 247
    LamUVU8 = 248
    LamP1B9 = 249
    LamP2B9 = 250
    LamUVB9 = 251
    LamP1U9 = 252
    LamP2U9 = 253
    LamUVU9 = 254
    LamP1B10 = 255
    LamP2B10 = 256
    LamUVB10 = 257
    LamP1U10 = 258
    LamP2U10 = 259
    LamUVU10 = 260
    LamP1B11 = 261
    LamP2B11 = 262
    LamUVB11 = 263
    LamP1U11 = 264
    LamP2U11 = 265
    LamUVU11 = 266
    LamP1B12 = 267
    LamP2B12 = 268
    LamUVB12 = 269
    LamP1U12 = 270
    LamP2U12 = 271
    LamUVU12 = 272
    LamP1B13 = 273
    LamP2B13 = 274
    LamUVB13 = 275
    LamP1U13 = 276
    LamP2U13 = 277
    LamUVU13 = 278
    LamP1B14 = 279
    LamP2B14 = 280
    LamUVB14 = 281
    LamP1U14 = 282
    LamP2U14 = 283
    LamUVU14 = 284
    LamP1B15 = 285
    LamP2B15 = 286
    LamUVB15 = 287
    LamP1U15 = 288
    LamP2U15 = 289
    LamUVU15 = 290
    LamP1B16 = 291
    LamP2B16 = 292
    LamUVB16 = 293
    LamP1U16 = 294
    LamP2U16 = 295
    LamUVU16 = 296
    LamP1B17 = 297
    LamP2B17 = 298
    LamUVB17 = 299
    LamP1U17 = 300
    LamP2U17 = 301
    LamUVU17 = 302
    LamP1B18 = 303
    LamP2B18 = 304
    LamUVB18 = 305
    LamP1U18 = 306
    LamP2U18 = 307
    LamUVU18 = 308
    LamP1B19 = 309
    LamP2B19 = 310
    LamUVB19 = 311
    LamP1U19 = 312
    LamP2U19 = 313
    LamUVU19 = 314
    LamP1B20 = 315
    LamP2B20 = 316
    LamUVB20 = 317
    LamP1U20 = 318
    LamP2U20 = 319
    LamUVU20 = 320
    LamP1B21 = 321
    LamP2B21 = 322
    LamUVB21 = 323
    LamP1U21 = 324
    LamP2U21 = 325
    LamUVU21 = 326
    LamP1B22 = 327
    LamP2B22 = 328
    LamUVB22 = 329
    LamP1U22 = 330
    LamP2U22 = 331
    LamUVU22 = 332
    LamP1B23 = 333
    LamP2B23 = 334
    LamUVB23 = 335
    LamP1U23 = 336
    LamP2U23 = 337
    LamUVU23 = 338
    LamP1B24 = 339
    LamP2B24 = 340
    LamUVB24 = 341
    LamP1U24 = 342
    LamP2U24 = 343
    LamUVU24 = 344
    LamP1B25 = 345
    LamP2B25 = 346
    LamUVB25 = 347
    LamP1U25 = 348
    LamP2U25 = 349
    LamUVU25 = 350
    LamP1B26 = 351
    LamP2B26 = 352
    LamUVB26 = 353
    LamP1U26 = 354
    LamP2U26 = 355
    LamUVU26 = 356
    LamP1B27 = 357
    LamP2B27 = 358
    LamUVB27 = 359
    LamP1U27 = 360
    LamP2U27 = 361
    LamUVU27 = 362
    LamP1B28 = 363
    LamP2B28 = 364
    LamUVB28 = 365
    LamP1U28 = 366
    LamP2U28 = 367
    LamUVU28 = 368
    LamP1B29 = 369
    LamP2B29 = 370
    LamUVB29 = 371
    LamP1U29 = 372
    LamP2U29 = 373
    LamUVU29 = 374
    LamP1B30 = 375
    LamP2B30 = 376
    LamUVB30 = 377
    LamP1U30 = 378
    LamP2U30 = 379
    LamUVU30 = 380
    LamP1B31 = 381
    LamP2B31 = 382
    LamUVB31 = 383
    LamP1U31 = 384
    LamP2U31 = 385
    LamUVU31 = 386
    LamP1B32 = 387
    LamP2B32 = 388
    LamUVB32 = 389
    LamP1U32 = 390
    LamP2U32 = 391
    LamUVU32 = 392
    LamP1B33 = 393
    LamP2B33 = 394
    LamUVB33 = 395
    LamP1U33 = 396
    LamP2U33 = 397
    LamUVU33 = 398
    LamP1B34 = 399
    LamP2B34 = 400
    LamUVB34 = 401
    LamP1U34 = 402
    LamP2U34 = 403
    LamUVU34 = 404
    LamP1B35 = 405
    LamP2B35 = 406
    LamUVB35 = 407
    LamP1U35 = 408
    LamP2U35 = 409
    LamUVU35 = 410
    LamP1B36 = 411
    LamP2B36 = 412
    LamUVB36 = 413
    LamP1U36 = 414
    LamP2U36 = 415
    LamUVU36 = 416
    LamP1B37 = 417
    LamP2B37 = 418
    LamUVB37 = 419
    LamP1U37 = 420
    LamP2U37 = 421
    LamUVU37 = 422
    LamP1B38 = 423
    LamP2B38 = 424
    LamUVB38 = 425
    LamP1U38 = 426
    LamP2U38 = 427
    LamUVU38 = 428
    LamP1B39 = 429
    LamP2B39 = 430
    LamUVB39 = 431
    LamP1U39 = 432
    LamP2U39 = 433
    LamUVU39 = 434
    LamP1B40 = 435
    LamP2B40 = 436
    LamUVB40 = 437
    LamP1U40 = 438
    LamP2U40 = 439
    ''' <summary>
    ''' 440 is the highest numbered member below the marker, and 441 to 499 are left unused before
    ''' Maximum.
    ''' </summary>
    LamUVU40 = 440

    'Marker for end of values
    Maximum = 500
End Enum

''' <summary>
''' As in FieldValueType, numbering starts at 1, so an Axis variable left at its default of 0 is not
''' X.
''' </summary>
Public Enum Axis
    X = 1
    Y = 2
    Z = 3
End Enum

''' <summary>
''' One editable row in a list view: it can remove itself, take a new numeric value and supply the
''' ListViewItem that shows it, and CanEdit reports whether editing is allowed.
''' </summary>
Interface IEditListRow
    Sub Delete()
    ''' <summary>
    ''' The new value always arrives as a Double, whatever the row displays.
    ''' </summary>
    Sub ChangeValue(ByVal newValue As Double)
    Function GetListViewItem() As ListViewItem
    ReadOnly Property CanEdit() As Boolean
End Interface

Interface IFieldValueGroup
    ''' <summary>
    ''' Node values are looked up by node id alone, while element values in the next member also
    ''' need a local node number within the element.
    ''' </summary>
    Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double
    Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double
    ''' <summary>
    ''' Only one type is reported as active, yet both lookups above still take the field value type
    ''' as an explicit argument.
    ''' </summary>
    Function ActiveFieldValueType() As FieldValueType
    Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean
    Sub RebuiltMesh()
    ''' <summary>
    ''' Rendering receives the model, the view settings, a SlimDX Direct3D 9 device and a flag that
    ''' forces the textures to be rebuilt.
    ''' </summary>
    Sub RenderGraphics(ByVal model As ModelData, ByVal displayInfo As ViewSettings, ByVal slimDXDevice As SlimDX.Direct3D9.Device, ByVal forceTextureRebuild As Boolean)
    ''' <summary>
    ''' Fills a table with max and min values.
    ''' </summary>
    ''' <param name="table">A table with two columns used for max and min values</param>
    ''' <returns>The number of data points in the table</returns>
    Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer
    Function FieldValueTypes() As IEnumerable(Of FieldValueType)
    ''' <summary>
    ''' The three arguments choose which field value types serve as the X, Y and Z components when
    ''' the maximum displacement is found.
    ''' </summary>
    Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double
    ''' <summary>
    ''' Units are looked up per field value type, so each type can be shown in its own unit.
    ''' </summary>
    Function DisplayUnit(ByVal fieldValueId As FieldValueType) As UnitClass
    Sub GraphicsUnitChanger(ByVal mouseX As Integer, ByVal mouseY As Integer)
End Interface

''' <summary>
''' Friend, so it is visible only inside this assembly; FieldValueThingOperations reads MaxAndMin
''' from it to fill the limits form.
''' </summary>
Friend Interface IFieldValueThing
    ReadOnly Property MaxAndMin() As MaxAndMinClass
End Interface
